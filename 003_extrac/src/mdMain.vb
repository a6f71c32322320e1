' Unpacks a cabinet file and gives the XML it contains a new name, driven by a comma-separated
' command line of folder, cabinet name and new name. It first deletes any existing file with the
' new name. It then extracts the cabinet into the same folder, waits briefly, and renames the
' extracted XML. Finally it deletes the cabinet.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Threading
Module mdMain

    Private Declare Function ExtractFiles Lib "advpack.dll" (ByVal pszCabName As String, ByVal pszExpandDir As String, ByVal dwFlags As Integer, ByVal pszFileList As String, ByVal lpReserved As IntPtr, ByVal dwReserved As Integer) As Integer
    Public Sub Main()
        Dim cmdline As String
        Dim strArgs() As String
        Dim strFolder As String
        Dim strOriginalname As String
        Dim strNewName As String
        Dim strExtractedName As String
        Try
            cmdline = Trim(VB.Command)
            strArgs = Split(cmdline, ",")
            ' At least three comma-separated fields are required, so UBound must be 2 or more; any
            ' extra fields are ignored, and fewer fields end the program silently.
            If UBound(strArgs) > 1 Then
                strFolder = strArgs(0)
                If Right(strFolder, 1) <> "\" Then
                    strFolder = strFolder & "\"
                End If
                strOriginalname = strArgs(1)
                strNewName = strArgs(2)
                ' Example: "data_1.cab" becomes "data.cab" and then "data.xml", while "data.cab"
                ' also yields "data.xml".
                strExtractedName = Replace(strOriginalname, "_1.cab", ".cab")
                strExtractedName = Replace(strExtractedName, ".cab", ".xml")
                ' Rename throws if the destination already exists, so the old file is cleared and
                ' deleted first; any failure here is swallowed and surfaces later as a rename
                ' error.
                If File.Exists(strFolder & strNewName) Then
                    Try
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
                    ' Four 100 ms pauses with message pumping give roughly 400 ms before the
                    ' rename.
                    For i As Integer = 0 To 3
                        System.Windows.Forms.Application.DoEvents()
                        Threading.Thread.Sleep(100)
                    Next
                    Rename(strFolder & strExtractedName, strFolder & strNewName)
                Catch ex As Exception
                    Environment.Exit(1)
                End Try
                ' This is reached only after a successful rename, because the failure path has
                ' already exited.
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
