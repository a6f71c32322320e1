' Wraps folder and drive operations in plain functions that report the outcome as a Boolean or a
' small integer code. Most folder functions check that the folder exists, call System.IO or a
' Visual Basic runtime routine, and turn caught exceptions into a return code. g_Copy_Folder and
' sizeFolder call themselves for each subfolder. Drive functions either find a drive by its first
' letter in DriveInfo.GetDrives or ask WMI's Win32_LogicalDisk for byte counts, and getUsedSpace
' combines two such queries. getCurrent, setCurrentDir and getRootDrive read or change the
' process's current directory.
Option Strict Off
Option Explicit On 
Imports System.IO
Imports System.Security
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility
Imports System.Management
Module _modFolder

    '    folderPath - full path added 
    Public Function existFolder(ByVal folderPath As String) As Boolean
        Dim path$
        ' A dot after the last backslash makes it count as a file path, so only the part up to and
        ' including the last backslash is checked; "C:\a\b.txt" checks "C:\a\".
        If InStrRev(folderPath, "\", -1, CompareMethod.Text) < InStrRev(folderPath, ".", -1, CompareMethod.Text) Then
            path = Left$(folderPath, InStrRev(folderPath, "\", -1, CompareMethod.Text))
        Else
            path = folderPath
        End If

        ' A folder whose own name holds a dot, such as "C:\a\v1.2", is cut back to "C:\a\", so its
        ' parent is checked instead. A path with neither a backslash nor a dot gives 0 < 0, which
        ' is false, so it is checked as given.
        If Directory.Exists(path) = True Then
            existFolder = True
        Else
            existFolder = False
        End If

    End Function

    '    folderPath - full path added 
    Public Function createFolder(ByVal folderPath As String) As Boolean
        Dim path$
        ' Same rule as existFolder: a dot after the last backslash means a file path, so the folder
        ' up to the last backslash is created instead.
        If InStrRev(folderPath, "\", -1, CompareMethod.Text) < InStrRev(folderPath, ".", -1, CompareMethod.Text) Then
            path = Left(folderPath, InStrRev(folderPath, "\", -1, CompareMethod.Text))
        Else
            path = folderPath
        End If
        ' An existing folder returns True without any work. CreateDirectory also creates every
        ' missing parent folder along the path.
        If Not System.IO.Directory.Exists(path) Then
            Try
                System.IO.Directory.CreateDirectory(path)
                createFolder = True
            Catch ex As Exception
                createFolder = False
            End Try
        Else
            createFolder = True
        End If

    End Function

    Public Function getCurrent() As String

        getCurrent = System.IO.Directory.GetCurrentDirectory()

    End Function

    Public Function setCurrentDir(ByVal path As String) As Boolean
        If Directory.Exists(path) Then
            Try
                ' A path whose second character is a colon starts with a drive letter, so ChDrive
                ' switches to that drive before ChDir. UNC and relative paths skip this step.
                If Mid(path, 2, 1) = ":" Then ChDrive(path)
                ChDir(path)
                setCurrentDir = True
            Catch dirNot As DirectoryNotFoundException
                setCurrentDir = False
            End Try
        Else
            setCurrentDir = False
        End If

    End Function

    Public Function getRootDrive() As String
        ' Returns the root of the current directory, for example "C:\" when the current directory
        ' is "C:\work\x".
        getRootDrive = Directory.GetDirectoryRoot(Directory.GetCurrentDirectory)
    End Function

    '    folderPath - full path 
    '    recursive - ok or no
    Public Function g_Delete_Folder(ByVal sFolderPath As String, Optional ByVal recursive As Boolean = True) As Boolean

        If System.IO.Directory.Exists(sFolderPath) Then
            Try
                ' With recursive set to False, a folder that is not empty makes Delete throw, and
                ' the function returns False.
                System.IO.Directory.Delete(sFolderPath, recursive)
                g_Delete_Folder = True
            Catch ex As Exception
                g_Delete_Folder = False
            End Try
        Else
            ' A missing folder counts as success, so True means the folder is no longer there.
            g_Delete_Folder = True
        End If
    End Function

    '    newpath - full path
    '    ex: -1:folderPath not exist - 0: don't  rename - 1:ok
    Function renameFolder(ByVal folderPath As String, ByVal newpath As String) As Integer

        ' The trailing backslash is removed so that the prefix computed below ends at the parent
        ' folder: "C:\a\old\" becomes "C:\a\old", which gives left1 = "C:\a\".
        If Right$(folderPath, 1) = "\" Then
            folderPath = Left$(folderPath, folderPath.Length - 1)
        End If

        If Right$(newpath, 1) = "\" Then
            newpath = Left$(newpath, newpath.Length - 1)
        End If

        Dim left1$
        Dim left2$
        left1 = Left$(folderPath, InStrRev(folderPath, "\", -1, CompareMethod.Text))
        left2 = Left$(newpath, InStrRev(newpath, "\", -1, CompareMethod.Text))

        If Directory.Exists(folderPath) = True Then
            ' Rename is tried only when both paths share the same parent prefix, so this function
            ' never moves a folder elsewhere. Different parents return 0 without any attempt.
            If left1 = left2 Then
                Try
                    Rename(folderPath, newpath)
                    renameFolder = 1
                Catch ex As Exception
                    renameFolder = 0
                End Try
            Else
                renameFolder = 0
            End If
        Else
            renameFolder = -1
        End If

    End Function

    '    number - 0:sourceFolder not exist - 1:ok - -1:Error
    Public Function g_Copy_Folder _
                   (ByVal sSourceFolder As String, _
                    ByVal sDestFolder As String, _
                    Optional ByVal bOverWrite As Boolean = True) As Integer
        Try

            If System.IO.Directory.Exists(sSourceFolder) Then
                If System.IO.Directory.Exists(sDestFolder) Then
                    ' An existing destination with bOverWrite set to False returns 0, the same
                    ' code as a missing source, and copies nothing. Inside the recursion that 0 is
                    ' not -1, so such a subfolder is skipped and the loop goes on.
                    If bOverWrite = False Then Return 0
                Else
                    System.IO.Directory.CreateDirectory(sDestFolder)
                End If

                Dim nxtFile As System.IO.FileInfo
                Dim nxtFld As System.IO.DirectoryInfo
                Dim nxtSFld As System.IO.DirectoryInfo

                nxtFld = New System.IO.DirectoryInfo(sSourceFolder)
                ' Only the files directly inside the source are copied here. Subfolders are
                ' handled by the recursive calls in the next loop.
                For Each nxtFile In nxtFld.GetFiles
                    System.IO.File.Copy(sSourceFolder & "\" & nxtFile.Name, _
                                        sDestFolder & "\" & nxtFile.Name, _
                                        bOverWrite)
                Next
                For Each nxtSFld In nxtFld.GetDirectories
                    ' A subfolder call catches its own errors; its -1 is passed on.
                    If g_Copy_Folder(sSourceFolder & "\" & nxtSFld.Name, _
                                  sDestFolder & "\" & nxtSFld.Name, bOverWrite) = -1 Then Return -1
                Next
                g_Copy_Folder = 1
            Else
                g_Copy_Folder = 0
            End If
        Catch ex As Exception
            ' Any exception, including one from File.Copy partway through, returns -1. Files
            ' already copied stay in the destination.
            g_Copy_Folder = -1
        End Try
    End Function

    '    return folderSize in bytes
    Public Function sizeFolder(ByVal folderPath As String) As Long
        ' -1 marks a missing folder, while 0 comes from the caught exceptions below.
        If Directory.Exists(folderPath) = False Then
            sizeFolder = -1
            Exit Function
        End If
        Try
            Dim sf As String
            Dim sPath As String
            Dim fi As FileInfo
            Dim size As Long

            ' get every file from specified directory  
            ' iterate through each file 
            For Each sPath In Directory.GetFileSystemEntries(folderPath)
                sf = sPath
                ' Any entry that is not a file is treated as a folder and sized by a recursive
                ' call.
                If IO.File.Exists(sPath) Then
                    fi = New FileInfo(sPath)
                    size = size + fi.Length
                Else
                    Dim size_folder As Long = 0
                    ' The sizes add up through the recursion: a 100-byte file plus a subfolder
                    ' holding a 50-byte file gives 150.
                    size = size + sizeFolder(sPath)
                End If
            Next
            sizeFolder = size
        Catch ex1 As System.ArgumentNullException
            sizeFolder = 0
        Catch ex1 As System.Security.SecurityException
            sizeFolder = 0
        Catch ex As System.ArgumentException
            sizeFolder = 0
        Catch ex As System.IO.DirectoryNotFoundException
            sizeFolder = 0
        End Try

    End Function

    '    movePath - full path move to
    '    ex: -1:folder not exist - 0:can't move folder - 1:moved
    Public Function moveFolder(ByVal path As String, ByVal movePath As String) As Integer
        If System.IO.Directory.Exists(path) = False Then
            moveFolder = -1
            Exit Function
        End If

        Try

            ' The roots of the two paths are compared, so a move to another volume returns 0
            ' without an attempt, because Directory.Move cannot cross volumes.
            If Directory.GetDirectoryRoot(path) = Directory.GetDirectoryRoot(movePath) Then

                ' The parent of the target is created first so that Move has a place to put the
                ' folder. For "D:\x\y\z", the folder "D:\x\y" is created.
                Dim parentPath As String = System.IO.Path.GetDirectoryName(movePath)
                If System.IO.Directory.Exists(parentPath) = False Then
                    System.IO.Directory.CreateDirectory(parentPath)
                End If

                System.IO.Directory.Move(path, movePath)
                moveFolder = 1
            Else
                moveFolder = 0
            End If
        Catch ex1 As System.ArgumentNullException
            moveFolder = 0
        Catch ex1 As System.Security.SecurityException
            moveFolder = 0
        Catch ex As System.ArgumentException
            moveFolder = 0
        Catch ex As System.IO.IOException
            moveFolder = 0
        End Try
    End Function

    Public Function getVolumeLabel(ByVal drive As String, ByRef label As String) As Boolean
        Dim drives() As System.IO.DriveInfo
        Dim d As System.IO.DriveInfo
        drives = System.IO.DriveInfo.GetDrives()
        Dim n_label$ = ""
        For Each d In drives
            ' Only the first letter is compared, ignoring case, so "c", "C:" and "c:\" all match
            ' the drive "C:\".
            If UCase(Left(d.Name, 1)) = UCase(Left(drive, 1)) Then
                If d.IsReady = True Then
                    n_label = d.VolumeLabel
                    getVolumeLabel = True
                End If
                ' The search stops at the first drive with that letter. A drive that is missing or
                ' not ready leaves the result False and sets label to "".
                Exit For
            End If
        Next
        label = n_label
    End Function

    '    drive -  ("c")
    Public Function getFreeSpace(ByVal drive As String, ByRef size As Long) As Boolean

        On Error GoTo err

        Dim diskClass As System.Management.ManagementObject
        ' Win32_LogicalDisk names look like "C:", so a bare "c" matches no row. The loop then
        ' never runs, the function returns False, and size is left unchanged. Backslashes and
        ' single quotes are escaped for the WQL string literal.
        Dim search As New System.Management.ManagementObjectSearcher _
            ("SELECT * FROM Win32_LogicalDisk where name='" & Replace(Replace(drive, "\", "\\"), "'", "\'") & "'")

        For Each diskClass In search.Get
            ' The freespace value comes back late-bound, and Option Strict Off lets it convert to
            ' Long.
            size = diskClass("freespace")
            getFreeSpace = True
            Exit Function
        Next
        Exit Function
' Any error raised after On Error sets size to 0 and returns False.
err:

        size = 0
        getFreeSpace = False
    End Function

    '    drive -  ("c")
    Public Function getFullSpace(ByVal drive As String, ByRef size As Long) As Boolean
        ' refference:System.Management
        '        Imports System.Management
        On Error GoTo err

        Dim diskClass As System.Management.ManagementObject
        Dim search As New System.Management.ManagementObjectSearcher _
            ("SELECT * FROM Win32_LogicalDisk where name='" & Replace(Replace(drive, "\", "\\"), "'", "\'") & "'")

        For Each diskClass In search.Get
            ' The size property is the total capacity of the disk in bytes.
            size = diskClass("size")
            getFullSpace = True
            Exit Function
        Next
        Exit Function
err:
        size = 0
        getFullSpace = False
    End Function

    '    drive -  get 2 charactor
    Public Function getUsedSpace(ByVal drive As String, ByRef size As Long) As Boolean

        On Error GoTo err

        Dim ffreeSize As Long
        Dim fFullSize As Long

        If getFullSpace(drive, fFullSize) Then
            If getFreeSpace(drive, ffreeSize) Then
                ' The used space is the difference of the two queries: 500 GB in total and 120 GB
                ' free gives 380 GB.
                size = fFullSize - ffreeSize
                getUsedSpace = True
                Exit Function
            End If

        Else
            size = 0
            getUsedSpace = False
            Exit Function
        End If
' Control also falls through to this label when getFullSpace succeeds but getFreeSpace fails, so
' that case also ends with size 0 and False.
err:
        size = 0
        getUsedSpace = False
    End Function

    '    return drive type
    Public Function getDriveType(ByVal drive As String) As String

        Dim drives() As System.IO.DriveInfo
        Dim d As System.IO.DriveInfo
        drives = System.IO.DriveInfo.GetDrives()
        Dim n_type$ = ""
        ' There is no Exit For, so the last drive with a matching letter wins. The result reads
        ' like "Fixed drive" or "CDRom drive", or "" when no drive matches.
        For Each d In drives
            If UCase(Left(d.Name, 1)) = UCase(Left(drive, 1)) Then
                n_type = d.DriveType.ToString() & " drive"
            End If

        Next
        getDriveType = n_type

    End Function


    '   return true or false  
    Public Function g_Get_CDReady(ByRef sDrive As String) As Boolean

        Dim drives() As System.IO.DriveInfo
        Dim d As System.IO.DriveInfo
        drives = System.IO.DriveInfo.GetDrives()
        Dim n_ready As Boolean = False
        For Each d In drives
            ' Any drive letter is checked, not only optical drives. sDrive is read but never
            ' assigned, and an unknown letter returns False.
            If UCase(Left(d.Name, 1)) = UCase(Left(sDrive, 1)) Then
                If d.IsReady = True Then
                    n_ready = True
                Else
                    n_ready = False
                End If
                Exit For
            End If
        Next
        g_Get_CDReady = n_ready

    End Function



End Module
