Imports Microsoft.VisualBasic
Imports System
Imports System.Security.Cryptography
Imports System.Management
Imports Microsoft.Win32
Imports System.Diagnostics

Module modSystemCheck

    ''' <summary>
    ''' Resolves the model in order: the cached value; then running pnp.exe -model from the install
    ''' path, with the working directory set to the application folder, and reading the result with
    ''' Get_User_Giljabi_Model; then the cmodel value in the userinfo section of the ini. Only
    ''' PLUTO2 gets a battery check. Every other model, and any error, returns True.
    ''' </summary>
    Public Function IsPlug() As Boolean
        On Error GoTo Err_Handle

        If User_Giljabi_Model = "" Then
            ChDir(My.Application.Info.DirectoryPath)
            g_ShellWaitPnP(Inst_Path & "pnp.exe -model", ProcessWindowStyle.Normal)
            User_Giljabi_Model = Get_User_Giljabi_Model()
        End If
        If User_Giljabi_Model = "" Then
            User_Giljabi_Model = g_read_Ini("userinfo", "cmodel", "")
        End If

        If User_Giljabi_Model.ToUpper = "PLUTO2" Then
            Dim strCharge As Integer = 0
            Dim IsCharge As Boolean = False
            Dim getData As Object
            Dim objreturn As Object
            Dim queryCollection As Object

            getData = New ManagementClass("Win32_Battery")
            queryCollection = getData.GetInstances

            ' Each battery instance overwrites strCharge, so the last one enumerated decides. A
            ' system with no battery leaves strCharge at 0, so IsPlug returns False.
            For Each objreturn In queryCollection
                strCharge = Integer.Parse(objreturn("BatteryStatus").ToString)
            Next

            ' In Win32_Battery, a BatteryStatus of 2 means the system has AC power, so only that
            ' value counts as plugged in.
            If strCharge = 2 Then
                IsCharge = True
            Else
                IsCharge = False
            End If
            Return IsCharge
        Else
            Return True
        End If
        Exit Function

Err_Handle:

        Return True
    End Function

End Module
