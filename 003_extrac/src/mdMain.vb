Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Threading
Module mdMain

    Private Declare Function ExtractFiles Lib "advpack.dll" (ByVal pszCabName As String, ByVal pszExpandDir As String, ByVal dwFlags As Integer, ByVal pszFileList As String, ByVal lpReserved As IntPtr, ByVal dwReserved As Integer) As Integer
    Public Sub Main()
        Dim cmdline As String
        Dim splaa() As String
        Dim strFolder As String
        Dim strOriginalname As String
        Dim strNewName As String
        Dim strNewfullfile As String
        Try
            cmdline = Trim(VB.Command)
            splaa = Split(cmdline, ",")
            ' Expects comma-separated arguments: folder, cabinet file name, target file name, all
            ' resolved inside the folder.
            If UBound(splaa) > 1 Then
                strFolder = splaa(0)
                If Right(strFolder, 1) <> "\" Then
                    strFolder = strFolder & "\"
                End If
                strOriginalname = splaa(1)
                strNewName = splaa(2)
                ' Derives the extracted XML name from the cabinet name, e.g. "data_1.cab" becomes
                ' "data.cab", then "data.xml".
                strNewfullfile = Replace(strOriginalname, "_1.cab", ".cab")
                strNewfullfile = Replace(strNewfullfile, ".cab", ".xml")
                ' Rename fails if the destination exists, so any old target is removed first.
                If File.Exists(strFolder & strNewName) Then
                    Try
                        ' Clearing attributes lets Delete succeed on a read-only file.
                        System.IO.File.SetAttributes(strFolder & strNewName, System.IO.FileAttributes.Normal)
                        System.IO.File.Delete(strFolder & strNewName)
                    Catch ex As Exception
                        Err.Clear()
                    End Try
                End If
                ' An extraction or rename failure keeps the cabinet and ends with exit code 1.
                Try
                    ExtractFiles(strFolder & strOriginalname, strFolder, 0, "*.*", 0, 0)
                    System.Windows.Forms.Application.DoEvents()
                    ' Waits about 400 ms, in 100 ms steps, before renaming the extracted file.
                    For i As Integer = 0 To 3
                        System.Windows.Forms.Application.DoEvents()
                        Threading.Thread.Sleep(100)
                    Next
                    Rename(strFolder & strNewfullfile, strFolder & strNewName)
                Catch ex As Exception
                    Environment.Exit(1)
                End Try
                If File.Exists(strFolder & strOriginalname) Then
                    Try
                        System.IO.File.SetAttributes(strFolder & strOriginalname, System.IO.FileAttributes.Normal)
                        System.IO.File.Delete(strFolder & strOriginalname)
                    Catch ex As Exception
                        Err.Clear()
                    End Try
                End If
                End
            Else
                End
            End If
        Catch ex As Exception
            End
        End Try
        End
    End Sub

End Module
