' Declares the Win32 constants and user32/shell32 functions the program calls, and shows the
' program in the tray through the form's own NotifyIcon rather than through the NOTIFYICONDATA
' structure. AddIcon and RemoveIcon share the User_Setting_Tray flag. In this module the flag is
' set true only at the end of AddIcon and cleared by RemoveIcon. Because Option Strict is Off, the
' form is passed as Object, so its NotifyIcon, icon and contextmenustrip1 members are looked up at
' run time and a form lacking them fails only when called.
Option Strict Off
Option Explicit On


Module iconstray
    Public Structure NOTIFYICONDATA
        Public cbSize As Integer
        Public hwnd As Integer
        Public uId As Integer
        Public uFlags As Integer
        Public ucallbackMessage As Integer
        Public hIcon As Integer
        Public szTip As String
    End Structure

    Public TrayIcon As NOTIFYICONDATA
    Public Const WM_CLOSE = &H10S
    Public Const WM_LBUTTONDBLCLK = &H203S
    Public Const WM_LBUTTONDOWN = &H201S
    Public Const WM_LBUTTONUP = &H202S
    Public Const WM_RBUTTONDBLCLK = &H206S
    Public Const WM_RBUTTONDOWN = &H204S
    Public Const WM_RBUTTONUP = &H205S
    Public Const WM_MOUSEMOVE = &H200S
    Public Const WM_NULL = &H0S
    Public Const NIM_ADD = &H0S
    Public Const NIM_MODIFY = &H1S
    Public Const NIM_DELETE = &H2S
    Public Const NIF_MESSAGE = &H1S
    Public Const NIF_ICON = &H2S
    Public Const NIF_TIP = &H4S
    Public Const HWND_NOTOPMOST = -2S
    Public Const HWND_TOPMOST = -1S
    Public Const SWP_NOMOVE = &H2S
    Public Const SWP_NOSIZE = &H1S
    Public Const SM_TABLETPC = 86S
    Public Const SM_MEDIACENTER = 87S
    Public Const SM_CXFULLSCREEN = 16S
    Public Const SM_CYFULLSCREEN = 17S
    Public Const SM_CXMAXIMIZED = 61S
    Public Const SM_CYMAXIMIZED = 62S
    Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Object) As Integer
    Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Integer
    Declare Function GetSystemMetrics Lib "user32" (ByVal nIndex As Integer) As Integer


    Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" ( _
    ByVal hwnd As Integer, _
    ByVal lpOperation As String, _
    ByVal lpFile As String, _
    ByVal lpParameters As String, _
    ByVal lpDirectory As String, _
    ByVal nShowCmd As Integer) As Integer
    Declare Function GetDesktopWindow Lib "user32" () As Integer

    Public Const LB_SETHORIZONTALEXTENT = &H194S

    '_____________________________________________________________________________
    Public Sub ShellEx(ByRef f As String)
        Dim lRet As Integer
        ' Opens f with the shell's "open" action, as a double-click would, using Inst_Path as the
        ' working directory and show command 1 (normal window). The result code lands in lRet and
        ' is not examined here.
        lRet = ShellExecute(GetDesktopWindow, "open", f, "", Inst_Path, 1)
    End Sub
    '_____________________________________________________________________________
    Public Sub read_win()
        ' Stores the paths returned by the two helpers in Win_Dir and Win_Sysdir.
        Win_Dir = g_Get_WindowsDir
        Win_Sysdir = g_Get_SystemDir
    End Sub

    Public New_Msg As String
    Public New_Msg_Set As Boolean
    ''' <summary>
    ''' Public tray flag: AddIcon clears it while it configures the icon and sets it once every step
    ''' has finished, and RemoveIcon clears it again.
    ''' </summary>
    Public User_Setting_Tray As Boolean
    Sub AddIcon(ByRef frm As Object, Optional ByRef sTip As String = "")
        Dim obj As Object
        User_Setting_Tray = False
        obj = frm.NotifyIcon
        obj.icon = frm.icon
        obj.visible = True
        ' The tooltip text is the "title_msg1" message with a NUL character appended.
        obj.text = Get_Web_Total_Setup_Message("title_msg1") & Chr(0)
        obj.ContextMenuStrip = frm.contextmenustrip1
        obj = Nothing
        User_Setting_Tray = True
    End Sub

    Sub RemoveIcon(ByRef frm As Object)
        ' The tray icon is disposed first so it leaves the notification area, then the form itself
        ' is disposed, so frm must not be used after this call.
        frm.notifyicon.dispose()
        frm.dispose()
        User_Setting_Tray = False
    End Sub
End Module
