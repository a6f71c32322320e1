' Closes processes and reads the program's hwfind.ini settings. HW_Find_Hide keeps polling every
' 10 ms and kills each process found by the given title until none remains. get_App_ini returns at
' most 128 characters of a value.
Imports System
Imports Microsoft.VisualBasic

Module mod_Delreg
    Public Sub HW_Hide_and_Del_RegKey()

        ' Any error raised by New_HardWare_Close jumps to Exit_Line and is cleared, so callers
        ' never see it.
        On Error GoTo Exit_Line
        New_HardWare_Close()

Exit_Line:
        Err.Clear()

    End Sub

    Public Sub HW_Find_Hide(ByRef parName As String)
        Dim sPID_H As Integer
KeepClosing:
        sPID_H = g_Find_ProcessByTitle(parName)
        If sPID_H <> 0 Then
            g_Kill_ProcessByID(sPID_H)
        End If
        Application.DoEvents()
        System.Threading.Thread.Sleep(10)
        If g_Find_ProcessByTitle(parName) <> 0 Then
            GoTo KeepClosing
        End If

    End Sub

    Public Function get_App_ini(ByRef sec_1 As String, ByRef sec_2 As String)
        Dim result
        Dim tmpstr As String
        Dim tmp As Object
        tmpstr = Space(128)
        tmp = g_read_Ini(sec_1, sec_2, Inst_Path & "hwfind.ini")
        result = Left(tmp, Len(tmpstr))
        get_App_ini = result
    End Function

End Module
