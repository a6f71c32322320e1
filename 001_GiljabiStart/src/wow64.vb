' Returns the WOW64 system directory through the ANSI kernel32 call.
Option Strict Off
Option Explicit On

Module wow64
	
	Public Declare Function GetSystemWow64Directory Lib "Kernel32.dll" Alias "GetSystemWow64DirectoryA" (ByVal lpBuffer As String, ByVal uSize As Integer) As Integer


    Function Win_SysWOWdir() As String
        Dim sTemp As String
        Dim iRet As Integer
		
		sTemp = Space(128)
		iRet = GetSystemWow64Directory(sTemp, 128)
		' Truncates to the returned length; a zero return yields an empty string.
		Win_SysWOWdir = Left(sTemp, iRet)
	End Function
End Module
