' Shows a popup notice that slides up into the bottom-right corner of the screen's working area,
' kept topmost and semi-transparent, with frmTrans drawn behind it as a slightly larger backdrop.
' Load places the form just below its final spot and starts Timer1, which raises it a pixel per
' tick, then sets Form_Show and shows frmTrans. Drags move the form only once Form_Show is set,
' and frmTrans.Timer2 hides the backdrop until the button is released. Clicking the message
' launches autoupdate.exe and pauses frmMain's timers, while the exit image records the time in
' down.ini, restarts those timers and closes both forms.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility
Friend Class frmMSGShow
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Working-area width and height read in Load; Timer1_Tick uses fY to find the final Top.
    ''' </summary>
    Private fX As Integer
    Private fY As Integer
    Private lngScaleX As Integer
    Private lngScaleY As Integer
    ''' <summary>
    ''' Pixels the form has risen so far during the slide-in, reset to 0 in Load.
    ''' </summary>
    Private slide_Size As Short
    ''' <summary>
    ''' Public flag read by lbl_Msg_Click to choose the autoupdate.exe arguments.
    ''' </summary>
    Public ModuleLive As Boolean
    ''' <summary>
    ''' Index 1 starts a drag and any other value ends it, but both are ignored while Form_Show is
    ''' False, and Timer1_Tick sets it only when the slide ends, so the form cannot be dragged while
    ''' sliding in. Starting a drag also enables frmTrans.Timer2, which hides the backdrop while
    ''' Frm_Down_Check stays True.
    ''' </summary>
    Sub Frm_Mouse_Drag(ByRef index As Short)
        If Form_Show Then
            If index = 1 Then
                Frm_Down_Check = True
                frmTrans.Timer2.Enabled = True
                Moving = True
            Else
                Frm_Down_Check = False
                Moving = False
            End If
        End If
    End Sub
    Dim Moving As Boolean 'Used for formMove
    ''' <summary>
    ''' Client coordinates of the point grabbed on MouseDown.
    ''' </summary>
    Dim mouseX As Single
    Dim mouseY As Single 'Used for formMove
    Private cur_Mouse_Count As Short

    Private Sub msgShow_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        On Error Resume Next
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)

        If User_Lang = "Korean" Then
            BackgroundImageLayout = ImageLayout.None
            BackgroundImage = System.Drawing.Image.FromFile(Inst_Path & "html\img\kor\tp_main_1.bmp")
        Else
            BackgroundImageLayout = ImageLayout.None
            BackgroundImage = System.Drawing.Image.FromFile(Inst_Path & "html\img\eng\tp_main_1.bmp")
        End If

        Width = 323
        Height = 132

        Label2.Font = New System.Drawing.Font(Label2.Font.Name, get_FontSize(9))

        ImgExit.Left = 294
        ImgExit.Top = 8

        ImgExit.Width = 19
        ImgExit.Height = 17

        Label2.Left = 12
        Label2.Top = 47
        Label2.Width = 303
        Label2.Height = 12

        lbl_Msg.Left = 12
        lbl_Msg.Top = 69
        lbl_Msg.Width = 301
        lbl_Msg.Height = 51
        User_Msg_Click = ""
        MakeWindowLayered(Me.Handle.ToInt32)
        g_TransparentWindow(Me, Me.Left, Me.Top, 0.7!)
        fX = My.Computer.Screen.WorkingArea.Width
        fY = My.Computer.Screen.WorkingArea.Height
        ' With a 1920 pixel wide working area Left is 1920 - 323 - 6 = 1591, so frmTrans at Left -
        ' 6 = 1585 and 335 wide ends exactly at 1920.
        Me.Left = fX - Me.Width - 6
        ' Equals fY - 7, which puts the form almost entirely below the working area as the slide
        ' starts.
        Me.Top = fY - Me.Height - 7 + Me.Height
        SetWindowPos(Me.Handle.ToInt32, HWND_TOPMOST, 0, 0, 10, 10, SWP_NOMOVE Or SWP_NOSIZE)
        Trans_FormW(Me, RGB(255, 0, 255), 323, 132)
        slide_Size = 0
        ' These five language IDs get an 8 point message font and all others 9 point, both passed
        ' through get_FontSize.
        If User_Lang_ID = "0804" Or User_Lang_ID = "0404" Or User_Lang_ID = "0C04" Or User_Lang_ID = "1004" Or User_Lang_ID = "1404" Then
            lbl_Msg.Font = New System.Drawing.Font(lbl_Msg.Font.Name, get_FontSize(8))
        Else
            lbl_Msg.Font = New System.Drawing.Font(lbl_Msg.Font.Name, get_FontSize(9))
        End If
        Me.Label2.ForeColor = System.Drawing.ColorTranslator.FromOle(RGB(0, 5, 112))
        Me.lbl_Msg.ForeColor = System.Drawing.ColorTranslator.FromOle(RGB(77, 77, 77))

        ' Owned by frmTrans so the popup stays above its backdrop.
        Me.Owner = frmTrans
        g_Set_Ini("refresh", sUserName & "_giljabistart", "", System.IO.Directory.GetDirectoryRoot(System.IO.Directory.GetCurrentDirectory()) & "lg_swupdate\update\down.ini")
        Timer1.Enabled = True
    End Sub
    Private Sub msgShow_MouseDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        Dim X As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y

        Frm_Mouse_Drag(1S)
        mouseX = X
        mouseY = Y
    End Sub
    Private Sub msgShow_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Dim X As Single = eventArgs.X
        Dim Y As Single = eventArgs.Y

        ImgExit.Image = Nothing

        If Moving Then
            ' Shifts the form by the cursor's movement from the grab point, e.g. grabbed at (50,
            ' 20) and now at (53, 18) moves it 3 right and 2 up; size is untouched because only X
            ' and Y are specified.
            SetBounds(Me.Left + X - mouseX, Me.Top + Y - mouseY, 0, 0, Windows.Forms.BoundsSpecified.X Or Windows.Forms.BoundsSpecified.Y)
        End If
    End Sub
    Private Sub msgShow_MouseUp(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        Frm_Mouse_Drag(0S)
    End Sub
    Public Sub ImgExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ImgExit.Click
        ' Cleared first so any later drag call does nothing while the forms close.
        Form_Show = False
        g_Set_Ini("EVENT", "time", Date.Now.ToString(), System.IO.Directory.GetDirectoryRoot(System.IO.Directory.GetCurrentDirectory()) & "lg_swupdate\update\down.ini")
        Delete_file(virtual_path)
        ' Resets User_System_Time and re-enables the frmMain timers that lbl_Msg_Click turns off.
        User_System_Time = GetTickCount()
        frmMain.tmrTimeCheck.Enabled = True
        frmMain.Timer4.Enabled = True
        frmTrans.Close()
        Me.Close()
    End Sub
    Private Sub ImgExit_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles ImgExit.MouseMove
        ImgExit.Cursor = System.Windows.Forms.Cursors.Hand
    End Sub
   
    Private Sub lbl_Msg_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lbl_Msg.Click
        ' Errors from launching or checking processes are skipped, so the click never raises.
        On Error Resume Next
        frmMain.Timer4.Enabled = False
        User_System_Time = GetTickCount()
        frmMain.tmrTimeCheck.Enabled = False

        ' The updater is started only when Gilautouc.exe is not running; ModuleLive picks the list
        ' start or wait restart arguments.
        If g_Find_ProcessName("Gilautouc.exe") = False Then

            If ModuleLive = False Then
                g_Shell_exe(My.Application.Info.DirectoryPath & "\autoupdate.exe", ProcessWindowStyle.Normal, "gilautouc list start", False)
                System.Windows.Forms.Application.DoEvents()
            Else
                g_Shell_exe(My.Application.Info.DirectoryPath & "\autoupdate.exe", ProcessWindowStyle.Normal, "gilautouc wait restart", False)
                System.Windows.Forms.Application.DoEvents()
            End If

        End If


        ' Checked after any launch, so Get_Opt_Msg runs whenever autoupdate.exe is found running,
        ' whether just started or already up.
        If g_Find_ProcessName("autoupdate.exe") = True Then
            Get_Opt_Msg("opt4_msg1")
        End If

    End Sub

    Private Sub lbl_Msg_MouseMove(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles lbl_Msg.MouseMove

        If CHECK_M = True Then
            lbl_Msg.Cursor = System.Windows.Forms.Cursors.Arrow
        Else
            lbl_Msg.Cursor = System.Windows.Forms.Cursors.Hand
        End If
    End Sub
	Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick

		' Stops at fY - Height - 7. SWP_NOMOVE and SWP_NOSIZE keep position and size, so 0, 0, 10,
		' 10 are ignored and only the topmost order is reapplied after frmTrans shows.
		If Me.Top <= fY - Me.Height - 7 Then
			Timer1.Enabled = False
			' Form_Show now lets drags through and marks the popup as fully shown.
			Form_Show = True
			g_Set_Ini("EVENT", "time", Date.Now.ToString(), System.IO.Directory.GetDirectoryRoot(System.IO.Directory.GetCurrentDirectory()) & "lg_swupdate\update\down.ini")
			' Snaps to the final Top before frmTrans loads, since frmTrans_Load positions itself
			' from frmMSGShow's Left and Top.
			Me.Top = fY - Me.Height - 7
			VB6.ShowForm(Me, VB6.FormShowConstants.Modeless, frmTrans)
			frmTrans.Show()
			SetWindowPos(Me.Handle.ToInt32, HWND_TOPMOST, 0, 0, 10, 10, SWP_NOMOVE Or SWP_NOSIZE)
		Else
			' Top = fY - 7 - slide_Size rises one pixel per tick, so a 132 pixel popup takes 132
			' ticks, at least 1.3 s at the 10 ms interval.
			Me.Top = fY - Me.Height - 7 + Me.Height - slide_Size
			slide_Size = slide_Size + 1
			System.Windows.Forms.Application.DoEvents()
		End If
	End Sub
End Class
