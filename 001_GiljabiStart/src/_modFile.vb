' Wraps file system work: existence checks, creating, copying, moving, renaming and deleting
' files, reading sizes, timestamps and version numbers, comparing version strings and extracting
' cabinet archives. Most routines report through an Integer code (usually 1 for success, 0 for a
' failed operation and -1 for missing or bad input) or through a Boolean plus a ByRef output. Path
' handling splits on the last backslash, and Get_Path and Get_Filename return the parts before and
' after it. g_Get_FileVersion reuses g_Exist_File, g_Copy_File reuses Get_Path, getSizeToStr
' formats through formatSize, and g_Check_VerString relies on VerStrConv for non-numeric parts.
Option Strict Off
Option Explicit On
Imports System
Imports System.IO
Imports Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Module _modFile
    '파일존재여부
    Public Function g_Exist_File(ByVal sFilePath As String) As Boolean
        ' Any runtime error leaves the result at its default of False.
        On Error GoTo Err_Proc

        If System.IO.File.Exists(sFilePath) = True Then
            g_Exist_File = True
        Else : g_Exist_File = False
        End If
        Exit Function
Err_Proc:
        Err.Clear()
    End Function
    '파일생성
    '경로포함,-1필터-folder생성에실패했습니다.
    Public Function createFile(ByVal filepath As String, ByVal overWrite As Boolean) As Integer
        ' Keeps the text up to and including the last backslash, so "C:\a\b\c.txt" gives
        ' "C:\a\b\".
        Dim sub_dir As String = Left(filepath, InStrRev(filepath, "\", , CompareMethod.Text))
        Try
            If Directory.Exists(sub_dir) = False Then
                Directory.CreateDirectory(Left(filepath, InStrRev(filepath, "\", , CompareMethod.Text)))
            End If
            ' FileMode.Create truncates an existing file to zero length, and the stream is closed
            ' at once, so an empty file is left behind.
            File.Create(filepath, 1024, FileOptions.SequentialScan).Close()

            ' Return codes are 1 for created, -1 for an unsupported path format and 0 for an I/O
            ' error. Other exception types reach the caller.
            createFile = 1
        Catch ex As NotSupportedException
            createFile = -1
        Catch ex2 As System.IO.IOException
            createFile = 0
        End Try
    End Function
    'ByVal filepath    String : filePath 가지고 있는 파일경로
    '     filesize ByRef Long   : 함수내 파라메터 전달 및 처리
    '파일크기구하기
    Public Function getSize(ByVal filepath As String, ByRef fileSize As Long) As Boolean
        Dim fs As System.IO.FileInfo
        If System.IO.File.Exists(filepath) = True Then
            fs = New System.IO.FileInfo(filepath)
            fileSize = fs.Length
            getSize = True

        Else : fileSize = 0
            getSize = False
        End If
    End Function
    Public Function getSizeToStr(ByVal filepath As String, ByRef filesize As String) As Boolean
        Dim fs As System.IO.FileInfo
        If System.IO.File.Exists(filepath) = True Then
            fs = New System.IO.FileInfo(filepath)
            filesize = formatSize(fs.Length)
            getSizeToStr = True

        Else
            ' This missing-file text differs from formatSize's " bytes" wording.
            filesize = "0Byte"
            getSizeToStr = False
        End If
    End Function
    '파일저장날짜구하기
    Public Function getDate(ByVal filepath As String, ByVal info As String) As Date
        Dim fs As System.IO.FileInfo
        If System.IO.File.Exists(filepath) = True Then
            fs = New System.IO.FileInfo(filepath)
            ' The codes are LWT for last write, LAT for last access and CT for creation, each with
            ' a U suffix for the UTC variant. An unknown code leaves the result at Nothing, the
            ' same as a missing file does.
            Select Case info
                Case "LWT"
                    getDate = fs.LastWriteTime
                Case "LAT"
                    getDate = fs.LastAccessTime
                Case "LWTU"
                    getDate = fs.LastWriteTimeUtc
                Case "LATU"
                    getDate = fs.LastAccessTimeUtc
                Case "CT"
                    getDate = fs.CreationTime
                Case "CTU"
                    getDate = fs.CreationTimeUtc
            End Select
        Else
            getDate = Nothing
        End If
    End Function
    '파일저장날짜변경
    Public Function setInformation(ByVal filepath As String, ByVal info As String, ByVal sValue As String) As Boolean
        '2003.11.03
        Dim fs As System.IO.FileInfo
        Dim value As System.DateTime
        value = New DateTime
        ' The string is parsed with the current culture before the file check, so an unparsable
        ' value throws even when the file is missing.
        value = DateTime.Parse(sValue)

        If System.IO.File.Exists(filepath) = True Then
            fs = New System.IO.FileInfo(filepath)
            Select Case info
                Case "LWT"
                    fs.LastWriteTime = value
                Case "LAT"
                    fs.LastAccessTime = value
                Case "LWTU"
                    fs.LastWriteTimeUtc = value
                Case "LATU"
                    fs.LastAccessTimeUtc = value
                Case "CT"
                    fs.CreationTime = value
                Case "CTU"
                    fs.CreationTimeUtc = value
            End Select
            ' True is returned for any existing file, even when info matches none of the codes and
            ' nothing is changed.
            setInformation = True

        Else : setInformation = False
        End If
    End Function
    Public Function g_Change_FileName(ByVal filepath As String, ByVal newName As String, ByVal overwrite As Boolean) As Integer
        
        If System.IO.File.Exists(filepath) = True Then
            Try
                ' The new name lands in the same folder as the old one, so "C:\d\a.txt" renamed to
                ' "b.txt" becomes "C:\d\b.txt". The result is 1 when renamed, 0 when Rename throws
                ' and -1 when the source is missing.
                Rename(filepath, Left(filepath, InStrRev(filepath, "\", , CompareMethod.Text)) & newName)
                g_Change_FileName = 1

            Catch ex As Exception
                g_Change_FileName = 0
            End Try
        Else : g_Change_FileName = -1
        End If
    End Function
    '파일삭제
    Public Function g_Delete_File(ByVal sFileName As String) As Boolean
        If System.IO.File.Exists(sFileName) = True Then
            Try
                ' Resetting the attributes to Normal lets read-only files be deleted.
                System.IO.File.SetAttributes(sFileName, FileAttributes.Normal)
                System.IO.File.Delete(sFileName)
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(10)
                g_Delete_File = True
            Catch ex As Exception
                g_Delete_File = False
            End Try
        Else
            ' A file that is already absent counts as deleted.
            g_Delete_File = True
        End If
    End Function
    '파일복사
    Public Function g_Copy_File(ByVal sSourceFileName As String, ByVal sDestFileName As String, Optional ByVal bOverWrite As Boolean = True) As Integer
        If sSourceFileName = "" Or sDestFileName = "" Then
            g_Copy_File = -1
        Else
            ' Get_Path drops the trailing backslash, so "D:\out\x.dll" yields "D:\out".
            Dim sub_dir As String = Get_Path(sDestFileName)
            If System.IO.File.Exists(sSourceFileName) Then
                Try
                    If Directory.Exists(sub_dir) = False Then
                        Directory.CreateDirectory(sub_dir)
                    End If
                    ' An existing destination is made writable and deleted before the copy, so
                    ' read-only targets are replaced too.
                    If System.IO.File.Exists(sDestFileName) Then
                        System.IO.File.SetAttributes(sDestFileName, FileAttributes.Normal)
                        System.IO.File.Delete(sDestFileName)
                        System.Windows.Forms.Application.DoEvents()
                    End If
                    System.IO.File.Copy(sSourceFileName, sDestFileName, bOverWrite)
                    ' The result is 1 when copied and 0 on NotSupportedException or IOException.
                    ' It is -1 for empty names, a missing source or any other exception.
                    g_Copy_File = 1
                Catch ex As NotSupportedException
                    g_Copy_File = 0
                Catch ex2 As System.IO.IOException
                    g_Copy_File = 0
                Catch ex3 As Exception
                    g_Copy_File = -1
                End Try
            Else
                g_Copy_File = -1
            End If
        End If
    End Function
    '파일이동
    'ByVal filePath   String : 이동할 파일
    '     movePath    String : 이동할 경로
    '     overWrite   Boolean : 파일이 존재하면 덮어쓰기를 허용하는지에 대한 여부
    Public Function moveFile(ByVal filePath As String, ByVal movePath As String, ByVal overwrite As Boolean) As Integer
        ' This is the folder part of movePath including its trailing backslash. It is created only
        ' on the branch where the destination does not yet exist.
        Dim sub_dir As String = Left(movePath, InStrRev(movePath, "\", , CompareMethod.Text))
        

        '원본파일이 존재하면
        If System.IO.File.Exists(filePath) Then
            Try
                '이동파일이 존재하면
                If System.IO.File.Exists(movePath) Then
                    If overwrite = True Then    '덮어씌우기 허용
                        System.IO.File.SetAttributes(movePath, FileAttributes.Normal)
                        System.IO.File.Delete(movePath)
                        System.IO.File.Move(filePath, movePath)
                        moveFile = 1
                    Else
                        moveFile = 0
                    End If  'overwrite
                Else
                    '파일이동
                    If Directory.Exists(sub_dir) = False Then
                        Directory.CreateDirectory(sub_dir)
                    End If
                    System.IO.File.Move(filePath, movePath)
                    moveFile = 1
                End If

            Catch ex As Exception
                moveFile = 0
            End Try
        Else
            moveFile = -1
        End If
    End Function
    Public Function chkFileVersion(ByVal filePath As String, ByRef version As String) As Boolean
        If System.IO.File.Exists(filePath) = True Then
            Dim verInfo As FileVersionInfo
            verInfo = FileVersionInfo.GetVersionInfo(filePath)      '.FileVersion
            version = verInfo.FileVersion
            chkFileVersion = True
        Else
            chkFileVersion = False
        End If
    End Function

    Public Function compareFileVersion(ByVal filePath_A As String, ByVal filePath_B As String, ByRef result As Integer) As Boolean
        Dim verInfo As FileVersionInfo
        Dim version_A As Version
        verInfo = FileVersionInfo.GetVersionInfo(filePath_A)
        ' Version needs two to four numeric components, so a missing or non-numeric FileVersion
        ' throws here, and nothing in this function catches it.
        version_A = New Version(verInfo.FileVersion)
        verInfo = FileVersionInfo.GetVersionInfo(filePath_B)
        Dim version_1 As Version = New Version(verInfo.FileVersion)

        result = version_A.CompareTo(version_1)
        compareFileVersion = True

    End Function

    Public Function compareStrVersion(ByVal ver_A As String, ByVal ver_B As String, ByRef result As Integer) As Boolean
        Dim version_A As String = ver_A
        Dim version_1 As String = ver_B

        ' This is a plain string comparison, so the components are not compared as numbers: "1.10"
        ' against "1.9" is negative because '1' sorts before '9'.
        result = version_A.CompareTo(version_1)
        compareStrVersion = True
    End Function

    ''''''''''''''''''''''''
    Function g_Check_VerString(ByVal ver_Src As String, ByVal ver_Tar As String) As Short

        '버전문자열체크,ver_Src,ver_Tar
        '   Iif(ver_Src<ver_Tar,-1,iif(ver_Src>ver_Tar,1,0))

        On Error GoTo Err_Proc

        Dim l_DotCnt As Short, l_Idx As Short
        Dim sVar As String, sVar1 As String


        Dim iSstep, iTstep As Object

        Dim Check_Src() As String
        Dim Check_Tar() As String

        ' Pads whichever version has fewer dot-separated parts with ".0", then splits again on the
        ' next pass. For example, "1.2" against "1.2.3" becomes "1.2.0", so Check_Src and
        ' Check_Tar end up with the same number of parts.
        Do While True

            ' An empty version is treated as "0", so "" equals "0.0".
            If ver_Src = "" Then
                ver_Src = "0"
            End If

            If ver_Tar = "" Then
                ver_Tar = "0"
            End If

            Check_Src = Split(ver_Src, ".")
            Check_Tar = Split(ver_Tar, ".")

            iSstep = 0
            iTstep = 0
            iSstep = Split(ver_Src, ".")
            iTstep = Split(ver_Tar, ".")
            If UBound(iSstep) = UBound(iTstep) Then
                '.의개수가같으면
                Exit Do
            End If
            If UBound(iSstep) > UBound(iTstep) Then
                l_DotCnt = UBound(iSstep) - UBound(iTstep)
                For l_Idx = 0 To l_DotCnt - 1
                    ver_Tar = ver_Tar & ".0"
                Next
            Else
                l_DotCnt = UBound(iTstep) - UBound(iSstep)
                For l_Idx = 0 To l_DotCnt - 1
                    ver_Src = ver_Src & ".0" '끝자리0넣는자리
                Next

            End If
        Loop

        ' Compares part by part and returns at the first difference. Parts that are both numeric
        ' compare as Double; otherwise VerStrConv strips each to letters and digits and they
        ' compare as text. So "1.10" against "1.9" returns 1, but "10a" against "9a" returns -1.
        ' Equal parts throughout leave 0, and a runtime error jumping to Err_Proc also returns 0.
        For l_Idx = 0 To UBound(iSstep)
            '비교할부품번호
            sVar = Check_Src(l_Idx)
            sVar1 = Check_Tar(l_Idx)

            ' Empty parts, from input such as "1..2", count as 0.
            If sVar = "" Then sVar = "0"
            If sVar1 = "" Then sVar1 = "0"

            If IsNumeric(sVar) And IsNumeric(sVar1) Then
                '숫자일경우
                If CDbl(sVar) = CDbl(sVar1) Then
                    'ok
                    g_Check_VerString = 0
                ElseIf CDbl(sVar) > CDbl(sVar1) Then
                    Return 1 'ok
                Else
                    Return -1
                End If
            Else
                '숫자가아닐경우
                If VerStrConv(sVar) = VerStrConv(sVar1) Then
                    'ok
                    g_Check_VerString = 0
                ElseIf VerStrConv(sVar) > VerStrConv(sVar1) Then
                    Return 1 'ok
                Else
                    Return -1
                End If
            End If
        Next

        Exit Function
Err_Proc:
        Exit Function
    End Function


    '====================================================================
    Function VerStrConv(ByVal Vstr As String) As String
        'verStr만추출
        Dim strValue As String
        Dim i As Integer, j As Integer
        VerStrConv = ""
        ' Keeps only ASCII digits and letters, so "1-beta" becomes "1beta". Case is kept, so "B"
        ' and "b" still differ.
        For i = 1 To Len(Vstr)
            strValue = Mid(Vstr, i, 1)
            j = Asc(strValue)
            If (j >= Asc("0") And j <= Asc("9")) Or (j >= Asc("A") And j <= Asc("Z")) Or (j >= Asc("a") And j <= Asc("z")) Then
                VerStrConv = VerStrConv & strValue
            End If
        Next
    End Function

    Public Function unCabFile(ByVal filePath As String, ByVal savePath As String, ByVal zipType As String) As Integer
        Dim l_retpid As Integer
        Dim objProcess As Process

        If Directory.Exists(savePath) = False Then
            Directory.CreateDirectory(savePath)
        End If

        Try
            ' Makes savePath the current drive and directory for the whole process, which the
            ' extractor started by Shell inherits. The setting stays changed after the call
            ' returns.
            ChDrive(Left(savePath, 1))
            ChDir(savePath)
        Catch ex As System.IO.DirectoryNotFoundException
        End Try

        ' Quotes inside filePath are removed and the path is wrapped in a single pair. The window
        ' is hidden, and Shell returns the process id.
        l_retpid = Shell(System.Environment.SystemDirectory & "\extrac32.exe " & Chr(34) & Replace(filePath, Chr(34), "") & Chr(34) & " *.*", AppWinStyle.Hide)
        System.Windows.Forms.Application.DoEvents()

        ' Polls once a second until GetProcessById throws because the id no longer resolves to a
        ' process, so the call blocks until extraction ends.
        Do While (1)
            System.Threading.Thread.Sleep(1000)
            Try
                objProcess = Process.GetProcessById(l_retpid)
            Catch ex As Exception
                Exit Do
            End Try
        Loop
        ' 0 is returned regardless of what the extractor did.
        unCabFile = 0
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function Get_Path(ByRef sfilename As String) As String

        Dim lsPath_Name As String, lsTmp As String
        Dim liPos As Short

        lsTmp = sfilename
        ' Returns the text before the last backslash, without the backslash, so "C:\a\b.txt" gives
        ' "C:\a".
        liPos = InStrRev(lsTmp, "\")
        lsPath_Name = Left(lsTmp, liPos - 1)
        Get_Path = lsPath_Name

    End Function

    Public Function Get_Filename(ByRef sfilename As String) As String

        Dim lsPath_Name As String, lsTmp As String
        Dim liPos As Short

        lsTmp = sfilename
        ' Returns the text after the last backslash. With no backslash, liPos is 0 and the whole
        ' string comes back.
        liPos = InStrRev(lsTmp, "\")
        lsPath_Name = Right(lsTmp, Len(lsTmp) - liPos)
        Get_Filename = lsPath_Name

    End Function
    Public Function g_Get_FileVersion(ByVal sFile As String) As String
        If g_Exist_File(sFile) Then
            Dim verInfo As FileVersionInfo
            verInfo = FileVersionInfo.GetVersionInfo(sFile)      '.FileVersion
            g_Get_FileVersion = verInfo.FileVersion
        Else
            g_Get_FileVersion = "00.00.00.00"
        End If
    End Function

    Public Function formatSize(ByVal fileSize As Long, Optional ByVal pointCnt As Integer = 2) As String
        Dim tmpFileSize As Double
        Dim sret As String = ""
        Dim sformat As String

        tmpFileSize = fileSize
        ' pointCnt selects 0, 1 or 2 decimal places, and any other value falls back to none.
        Select Case pointCnt
            Case 0
                sformat = "##0"
            Case 1
                sformat = "##0.0"
            Case 2
                sformat = "##0.00"
            Case Else
                sformat = "##0"

        End Select

        ' The thresholds step in units of 1000 while the divisors are powers of 1024. With the
        ' default two decimals, 1000 bytes shows as "0.98 KB" and 1536000 bytes as "1.46 MB".
        Select Case tmpFileSize
            Case 0 To 999 'fileSize 는 바이트 파일
                sret = Format(fileSize, "") & " bytes"
            Case 1000 To 1023999 'KB
                sret = Format(fileSize / 1024, sformat) & " KB"
            Case 1024000 To 1023999999
                sret = Format(fileSize / (1024 * 1024), sformat) & " MB"
            Case Is > 1024000000
                sret = Format(fileSize / (1024 * 1024 * 1024), sformat) & " GB"
        End Select

        formatSize = sret
    End Function

    Public Function create_path(ByVal filename As String) As Boolean
        On Error GoTo l1

        Dim i As Integer
        create_path = False

        Dim ssFi As String
        Dim s() As String

        ssFi = filename

        ' Each prefix of the path is checked and created in turn, so "C:\a\b" gives "C:", then
        ' "C:\a", then "C:\a\b". Every part, including the last, is treated as a folder, so a file
        ' path would create a folder named after the file.
        s = Split(ssFi, "\", , CompareMethod.Text)

        ssFi = ""
        For i = 0 To UBound(s)
            ' The separator is skipped while the accumulated path is still blank, so the first
            ' part is not prefixed with a backslash.
            ssFi = ssFi & IIf(Trim(ssFi) = "", "", "\")
            ssFi = ssFi & s(i)
            If Not Directory.Exists(ssFi) Then
                Directory.CreateDirectory(ssFi)
            End If
        Next
        ' Any error jumps to l1, and the function returns False.
        Return True
l1:
        create_path = False
    End Function
End Module
