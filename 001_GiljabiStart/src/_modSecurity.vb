''' <summary>
''' Protects local data in three ways. First, ini_Sec_Enc and ini_Sec_Dec turn filedate_old.ini in
''' the application directory into TEMP_FILE and then delete the source: encoding writes the HEAD
''' record followed by each byte XORed with LOCK_CODE, and decoding checks that the file starts with
''' ID before XORing the rest back. Both subs use file numbers 1 and 2, the module-level cnt and
''' data, and Get_Temp_File_Name, which they call first so TEMP_FILE is set. Second, xmlFile_encrypt
''' and xmlFile_decrypt copy a file and apply FileInfo.Encrypt or Decrypt to the copy. Third,
''' g_WS_Encrypt builds the text "V" + random key digits + "X" padding + hex codes, and g_WS_Decrypt
''' undoes it with C_HexInt.
''' </summary>
Module _modSecurity
    Private Structure HEAD_RECORD
        Dim ID As String
        Dim METHOD As Byte
    End Structure

	Private HEAD As HEAD_RECORD
	Private i As Integer
	Private cnt As Long
	Private data As Byte

	Private Const ID As String = "lgfwup"
	Private Const LOCK_CODE As Short = 19

	Public TEMP_FILE As String

	Public Sub Get_Temp_File_Name()
		TEMP_FILE = My.Application.Info.DirectoryPath & "\filedate_old_tmp.ini"
	End Sub

	Public Sub ini_Sec_Enc()

		On Error GoTo ERR_IN_ENC

        Call Get_Temp_File_Name()

        HEAD.ID = ID
        HEAD.METHOD = 1 ' ENC

        FileOpen(1, My.Application.Info.DirectoryPath & "\filedate_old.ini", OpenMode.Binary, OpenAccess.Read)
        FileOpen(2, TEMP_FILE, OpenMode.Binary, OpenAccess.Write)
        FilePut(2, HEAD)

        For cnt = 1 To FileLen(My.Application.Info.DirectoryPath & "\filedate_old.ini")
            FileGet(1, data)
            ' XORing with LOCK_CODE is its own inverse, so decoding applies the same step. The
            ' result is assigned back to a Byte and always stays within 0–255.
            data = data Xor LOCK_CODE
            FilePut(2, data)
        Next

        FileClose()
        System.IO.File.SetAttributes(My.Application.Info.DirectoryPath & "\filedate_old.ini", System.IO.FileAttributes.Normal)
        System.IO.File.Delete(My.Application.Info.DirectoryPath & "\filedate_old.ini")
ERR_IN_ENC:
        Err.Clear()
    End Sub

    Public Sub ini_Sec_Dec()

		On Error GoTo ERR_IN_DEC

        Dim ID_IN As String
        Dim LEN_IN As Byte
        Call Get_Temp_File_Name()

        ID_IN = New String(" "c, 50)

        FileOpen(1, My.Application.Info.DirectoryPath & "\filedate_old.ini", OpenMode.Binary, OpenAccess.Read)

        FileGet(1, ID_IN, , False)
        FileGet(1, LEN_IN)

        ' A file that does not start with ID is only closed. It is neither decoded nor deleted.
        If Left(ID_IN, Len(ID)) = ID Then

            FileOpen(2, TEMP_FILE, OpenMode.Binary, OpenAccess.Write)

            ' The byte count excludes the 50-character ID buffer and the 1-byte LEN_IN just read.
            ' For example, a 151-byte file decodes 100 bytes.
            For cnt = 1 To FileLen(My.Application.Info.DirectoryPath & "\filedate_old.ini") - Len(ID_IN) - Len(LEN_IN)
                FileGet(1, data)
                data = data Xor LOCK_CODE
                FilePut(2, data)
            Next

            FileClose()

            System.IO.File.SetAttributes(My.Application.Info.DirectoryPath & "\filedate_old.ini", System.IO.FileAttributes.Normal)
            System.IO.File.Delete(My.Application.Info.DirectoryPath & "\filedate_old.ini")
        Else
            FileClose(1)
        End If
ERR_IN_DEC:
        Err.Clear()
    End Sub

    Public Function xmlFile_encrypt(ByVal filepath As String, ByVal savePath As String, ByVal overwrite As Boolean) As Integer
        If System.IO.File.Exists(filepath) Then
            System.IO.File.Copy(filepath, savePath, True)
            Dim fi As New System.IO.FileInfo(savePath)
            fi.Encrypt()
            Dim f As System.IO.FileStream = fi.OpenRead()
        End If
    End Function

    Public Function xmlFile_decrypt(ByVal filepath As String, ByVal savePath As String, ByVal overwrite As Boolean) As Integer
        If System.IO.File.Exists(filepath) Then
            System.IO.File.Copy(filepath, savePath, overwrite)
            Dim fi As New System.IO.FileInfo(savePath)
            fi.Decrypt()
        End If
    End Function

    Public Function g_WS_Decrypt(ByRef sCypherText As String) As String

        On Error GoTo ERR_IN_DECRYPT

        Dim sChar As String
        Dim sKeyChar As String
        Dim iChar As Integer
        Dim iKey As Short
        Dim iKeyChar As Integer
        Dim i As Integer
        Dim sPlainText As String

        sPlainText = ""
        Dim EIN_Decrypt As String
        EIN_Decrypt = Mid(sCypherText, 33, Len(sCypherText) - 32)
        ' Pair i starts at character 34 + 2(i−1), and key digit i sits at position 1 + i. As a
        ' worked case, pair "73" (115) with key digit "3" at i=1 gives 115 − 1 − ((47+3) Mod 57 =
        ' 50) = 64, which is "@". Encrypting "@" with that digit gives 64 + 50 + 1 = 115 again.
        For i = 1 To (Len(EIN_Decrypt) / 2)
            sChar = Mid(EIN_Decrypt, (i * 2), 2)
            sKeyChar = Mid(sCypherText, 1 + i, 1)
            iKey = C_HexInt(sChar)
            iChar = iKey - i
            iKeyChar = 47 + C_HexInt(sKeyChar)
            iKeyChar = iKeyChar Mod 57
            iChar = iChar - iKeyChar
            sPlainText = sPlainText & Chr(iChar)
        Next i
        Return sPlainText

ERR_IN_DECRYPT:

        Return sPlainText

    End Function

    Public Function g_WS_Encrypt(ByRef sPlainText As String) As String

        On Error GoTo ERR_IN_ENCRYPT

        Dim iChar As Integer
        Dim sChar As String
        Dim i As Integer
        Dim j As Integer
        Dim iSeed As Short
        Dim iKeyChar As Integer
        Dim iWork As Integer
        Dim sEncPwd As String
        Dim iPwdChar() As Short
        Dim sPwd() As String
        Dim sEncText() As String

        ReDim iPwdChar(32)
        ReDim sPwd(32)
        ReDim sEncText(32)

        Randomize(Timer)
        For i = 1 To 32
            iWork = Int(Rnd() * 16)
            sChar = Hex(iWork)
            iPwdChar(i) = iWork
            sPwd(i) = sChar
        Next i

        For i = 1 To Len(sPlainText)
            iChar = Asc(Mid(sPlainText, i, 1))
            iKeyChar = iPwdChar(i) + 47
            iKeyChar = iKeyChar Mod 57
            iChar = iChar + iKeyChar
            iChar = iChar + i
            sEncText(i) = Hex(iChar)
        Next i

        sEncPwd = "V"

        For i = 1 To Len(sPlainText)
            sEncPwd = sEncPwd & sPwd(i)
        Next i

        ' The padding brings the header to 33 characters. For example, 5 plain characters give "V"
        ' plus 5 key digits, which is 6 characters, so 27 "X" are added.
        iSeed = 32 - (Len(sEncPwd) - 1)
        For j = 1 To iSeed
            sEncPwd = sEncPwd & "X"
        Next j

        For i = 1 To 32
            sEncPwd = sEncPwd & sEncText(i)
        Next i

        Return sEncPwd

ERR_IN_ENCRYPT:

        Return g_WS_Encrypt

    End Function

    Public Function C_HexInt(ByRef sHex As String) As Short
        Dim i As Integer
        ' The search is linear over 0–255, comparing against Hex's uppercase form without a
        ' leading zero, so "4F" gives 79. Any string that is not matched, including lowercase or
        ' padded text, gives 0.
        For i = 0 To 255
            If Hex(i) = sHex Then
                C_HexInt = i
                Exit Function
            End If
        Next i
    End Function

End Module
