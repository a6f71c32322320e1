' Closes the windows of a system "new hardware" dialog. New_HardWare_Close first asks
' HW_Find_Hide_NewHW for the process that owns a window of class NewDevClass, stores that id in
' KillProcessId, and then lets EnumWindows call HookEnumWindowProc for every top-level window. The
' callback sends WM_CLOSE to each titled window whose owning process matches the stored id, so
' KillProcessId must be set before the enumeration starts.
Option Explicit On
Module mod_newhw
  '프로그램 사용... new hw
  '새로운 하드웨어 관련 신규 드라이버 인스톨시 자동 인스톨되는 과정의 창 종료
  '---------------------------------------------------------------------------
  Private Const MAX_PATH = 260
  ''' <summary>
  ''' Mirrors the Toolhelp process entry layout passed by reference to Process32First and
  ''' Process32Next; field order and sizes must match the native structure.
  ''' </summary>
  Private Structure PROCESSENTRY32
    Dim dwSize As Integer
    Dim cntUsage As Integer
    Dim th32ProcessID As Integer
    Dim th32DefaultHeapID As Integer
    Dim th32ModuleID As Integer
    Dim cntThreads As Integer
    Dim th32ParentProcessID As Integer
    Dim pcPriClassBase As Integer
    Dim dwFlags As Integer
    ''' <summary>
    ''' Marshalled inline as a fixed block of MAX_PATH characters, so the native call can fill the
    ''' executable name in place.
    ''' </summary>
    <VBFixedString(MAX_PATH), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=MAX_PATH)> Public szexeFile() As Char
  End Structure

  Private Declare Function DuringAddDevice Lib "devinst" () As Integer
  Private Declare Function EnumChildWindows Lib "user32" (ByVal hwndParent As Integer, ByVal lpEnumFunc As Integer, ByVal lParam As Integer) As Integer
  Private Declare Function GetClassName Lib "user32" Alias "GetClassNameA" (ByVal hwnd As Integer, ByVal lpClassName As String, ByVal nMaxCount As Integer) As Integer
  Public Delegate Function SubClassProcDelegate(ByVal hwnd As Integer, _
ByVal lParam As Integer) As Integer
  Private Declare Function EnumWindows Lib "user32" (ByVal lpEnumFunc As SubClassProcDelegate, ByVal lParam As Integer) As Integer
  Private Declare Function GetWindowText Lib "user32" Alias _
 "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As String, _
 ByVal cch As Integer) As Integer
  Private Declare Function GetWindow Lib "user32" _
 (ByVal hwnd As Integer, ByVal wCmd As Integer) As Integer

  Private Const GW_OWNER As Short = 4
  Private Const WM_CLOSE As Short = &H10
  Private Const WM_DESTROY As Short = &H2
  ''' <summary>
  ''' Shared between New_HardWare_Close and the EnumWindows callback; zero means no matching window
  ''' was found.
  ''' </summary>
  Private KillProcessId As Integer
  Private Const SW_HIDE As Short = 0
  Private Const SW_SHOW As Short = 5
  Private Const SW_MAXIMIZE As Short = 3
  Private Const SW_MINIMIZE As Short = 6
  Private Const SW_NORMAL As Short = 1
  Private Const SW_RESTORE As Short = 9

  Public Sub New_HardWare_Close()
    KillProcessId = HW_Find_Hide_NewHW("NewDevClass", "")
    ' With no owner process found, nothing is enumerated and no window is closed.
    If KillProcessId > 0 Then
      Call EnumWindows(AddressOf HookEnumWindowProc, 0)
    End If
  End Sub

  Public Function HookEnumWindowProc(ByVal hwnd As Integer, _
 ByVal lParam As Integer) As Integer
    Dim rc As Integer
    Dim procid As Integer
    Dim buffer As String
    Dim wbuf As String
    Dim cbuf As String

    buffer = Space$(MAX_PATH)
    wbuf = Space$(MAX_PATH)
    cbuf = Space$(MAX_PATH)

    Call GetClassName(hwnd, wbuf, MAX_PATH)
    Call GetWindowText(hwnd, buffer, MAX_PATH)
    ' Cuts the fixed-size buffer at the first null character the API wrote, leaving just the
    ' window title.
    buffer = Left(buffer, InStr(buffer, Chr(0)) - 1)

    ' Untitled windows are skipped, so only captioned windows of the target process get WM_CLOSE.
    If Len(buffer) > 0 Then
      Call GetWindowThreadProcessId(hwnd, procid)
      If procid = KillProcessId Then
        rc = SendMessage(hwnd, WM_CLOSE, 0, 0)
      End If
    End If


    ' A nonzero return tells EnumWindows to keep going, so every top-level window is checked
    ' rather than stopping after the first match.
    HookEnumWindowProc = 1
  End Function

  Private Declare Function FindWindow2 Lib "user32" Alias _
  "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As _
  String) As Integer
  Private Declare Sub Sleep Lib "Kernel32" (ByVal dwMilliseconds _
  As Integer)
  Private Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hwnd As Integer, ByRef lpdwProcessId As Integer) As Integer

  Public Function HW_Find_Hide_NewHW(ByVal className As String, ByVal parName As String) As Integer
    Dim idx, win As Integer
    Dim procid As Integer
    idx = 0
    ' Each pass tries FindWindow once; on a hit the owning process id is returned at once.
    Do
      win = FindWindow2(className, parName)
      If win Then
        Call GetWindowThreadProcessId(win, procid)
        idx = procid
        Exit Do
      End If
      ' Between attempts it pumps messages and waits 10 ms so the form stays responsive.
      System.Windows.Forms.Application.DoEvents()
      System.Threading.Thread.Sleep(10)
    Loop While FindWindow2(className, parName)
    HW_Find_Hide_NewHW = idx
  End Function

  Private Declare Function TerminateProcess Lib "Kernel32" (ByVal ApphProcess As Integer, ByVal uExitCode As Integer) As Integer
  Private Declare Function OpenProcess Lib "Kernel32" (ByVal dwDesiredAccess As Integer, ByVal blnheritHandle As Integer, ByVal dwAppProcessId As Integer) As Integer
  Private Declare Function ProcessFirst Lib "Kernel32" Alias _
  "Process32First" (ByVal hSnapshot As Integer, ByRef uProcess As _
  PROCESSENTRY32) As Integer
  Private Declare Function ProcessNext Lib "Kernel32" Alias _
  "Process32Next" (ByVal hSnapshot As Integer, ByRef uProcess As _
  PROCESSENTRY32) As Integer
  Private Declare Function CreateToolhelpSnapshot Lib "Kernel32" _
  Alias "CreateToolhelp32Snapshot" (ByVal lFlags As Integer, ByRef _
  lProcessID As Integer) As Integer
  Private Declare Function CloseHandle Lib "Kernel32" _
  (ByVal hObject As Integer) As Integer
  Private Declare Function SendMessage Lib "user32" _
  Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As _
  Integer, ByVal wParam As Integer, ByRef lParam As Object) As Integer
  Private Declare Function ChangeDeviceState Lib "devinst" _
  Alias "ChangeDeviceState" (ByVal hwid As String, ByVal use_sw _
  As Boolean) As Integer
  Private Declare Function GetParent Lib "user32" (ByVal hwnd As Integer) As Integer

End Module
