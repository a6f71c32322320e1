' A borderless download-progress window that places itself in the bottom-right corner of the
' screen's working area, takes its background, button and animation images from a language folder,
' and can be dragged by its body. Load sets the layout, images and layered transparency, then
' starts two timers. Timer_Ani cycles four icon frames, and the one-shot Timer1 drops the topmost
' state, sets label colors and shows the labels. Cancel and the exit image clear ini entries and
' only hide the form. Alt+F4 with confirmation clears other entries, closes both forms and ends
' the process.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Friend Class frmDownTmp
    Inherits System.Windows.Forms.Form
    '=================================================
    'Download form
    'Date : 20090202
    '=================================================
    'Trans Form.
    Dim fX As Integer
    Dim fY As Integer

    'Down File variable
    Dim User_Down_Id As String
    Dim User_File_Path As String
    Dim User_File_Name As String
    Dim User_ExeFile_Name As String
    Dim User_Src_Path As String
    Dim User_Des_Path As String

    Dim lastTime As Single

    'progress bar counter
    Dim ProgressBar_Cnt As Short

    'Download error count
    Dim Down_Error_Count As Short

    '=======================================
    'User Language folder
    '=======================================
    Dim Img_Full_Path As String

    '============================================
    'Form mosue move variable
    '============================================
    Dim Moving As Boolean
    ''' <summary>
    ''' Pointer position at mouse-down, in twips relative to the form; MouseMove subtracts it to get
    ''' the drag offset.
    ''' </summary>
    Dim mouseX As Single, mouseY As Single
    ''' <summary>
    ''' Index into img_AAni, kept in the range 0 to 3 by Timer_Ani_Tick.
    ''' </summary>
    Dim Img_AniCnt As Short
    ''' <summary>
    ''' An index of 1 starts a drag; any other value ends it. MouseDown passes 1 and MouseUp passes
    ''' 0.
    ''' </summary>
    Public Sub Frm_Mouse_Drag(ByRef index As Short)
        If index = 1 Then
            Moving = True
        Else
            Moving = False
        End If
    End Sub
    '============================================
    'Form Event
    '============================================
    Private Sub frmDownTmp_KeyUp(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Dim KeyCode As Short = eventArgs.KeyCode
        ' Integer division by &H10000 moves the modifier bits of KeyData down: Shift becomes 1,
        ' Control 2 and Alt 4. Alt+F4 alone gives 4, while Ctrl+Alt+F4 gives 6 and fails the test
        ' below.
        Dim Shift As Short = eventArgs.KeyData \ &H10000

        Dim MsgBoxResult As Short
        Dim Msg As String

        ' Any runtime error, such as a failed message lookup or close, falls through to the next
        ' statement, so the shutdown sequence still reaches End.
        On Error Resume Next

        If KeyCode = System.Windows.Forms.Keys.F4 And Shift = 4 Then

            Msg = Get_Web_Total_Setup_Message("title_msg1") & " " & Get_Web_Total_Setup_Message("altmsg1") & vbCrLf & vbCrLf & Get_Web_Total_Setup_Message("altmsg2")
            MsgBoxResult = MsgBox(Msg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, Get_Web_Total_Setup_Message("title_msg1"))
            If MsgBoxResult = Microsoft.VisualBasic.MsgBoxResult.Yes Then

                ''20090126 = 다운로드 중지
                modDownloading.bDone = True
                frmTrans.Hide()
                Me.Hide()
                ' These calls clear "current" and "totsetup" through g_Set_Ini_User. Cancel
                ' instead clears "current" and "work_user" through g_Set_Ini.
                g_Set_Ini_User("userinfo", "current", "", "")
                g_Set_Ini_User("userinfo", "totsetup", "", "")
                ' 20090123 사라짐..
                RemoveIcon(frmMain)
                ' Pending window messages from the hides and icon removal are processed before the
                ' forms close.
                System.Windows.Forms.Application.DoEvents()
                frmTrans.Close()
                ' The End statement that follows ends the whole process at once, so control never
                ' returns from a confirmed Alt+F4.
                Me.Close()

                End
            End If
        End If
    End Sub
    ''' <summary>
    ''' Order matters here. Img_Full_Path first holds only the language folder name, and later
    ''' becomes the full image folder that every Image.FromFile call uses. With On Error Resume
    ''' Next, a missing image file leaves that image unset and loading continues.
    ''' </summary>
    Private Sub frmDownTmp_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        On Error Resume Next

        '===================================================================
        'Global variable...
        '===================================================================
        User_Click_Form = "frmdowntmp"
        User_Msg_Click = "down"

        '' 20080807
        frmVisible = True

        '===================================================================
        'User Language Setting
        '===================================================================
        If User_Lang = "Korean" Then
            Img_Full_Path = "kor"
        Else
            Img_Full_Path = "eng"
        End If

        '===================================================================
        'Font' Size Setting
        '===================================================================
        lbl_label.Font = VB6.FontChangeSize(lbl_label.Font, user_Msg.get_FontSize(9)) '9

        ' Each control's font size comes from user_Msg.get_FontSize with a base of 9, and
        ' VB6.FontChangeSize returns a font of that size.
        Title_List.Font = VB6.FontChangeSize(Title_List.Font, user_Msg.get_FontSize(9)) '9

        lbl_downPro.Font = VB6.FontChangeSize(lbl_downPro.Font, user_Msg.get_FontSize(9)) '9
        lbl_RemainTime.Font = VB6.FontChangeSize(lbl_RemainTime.Font, user_Msg.get_FontSize(9)) '9
        lbl_Per.Font = VB6.FontChangeSize(lbl_Per.Font, user_Msg.get_FontSize(9)) '9
        lbl_Downsize.Font = VB6.FontChangeSize(lbl_Downsize.Font, user_Msg.get_FontSize(9)) '9

        '==========================================
        'Initail Setting
        '==========================================
        Img_Exit.Height = 15
        ' All positions are fixed pixel values laid out for the 472 by 322 form size set below.
        Img_Exit.Left = 444
        Img_Exit.Top = 14
        Img_Exit.Width = 17

        '==========================================
        'Set img
        '==========================================
        img_MAni.Width = 32
        img_MAni.Height = 38
        img_MAni.Top = 62
        img_MAni.Left = 32

        lbl_label.Height = 12
        lbl_label.Left = 96
        lbl_label.Top = 60
        lbl_label.Width = 343

        Title_List.Height = 92
        Title_List.Left = 17
        Title_List.Top = 110
        Title_List.Width = 438

        lbl_downPro.Height = 12
        lbl_downPro.Left = 24
        lbl_downPro.Top = 216
        lbl_downPro.Width = 240

        lbl_RemainTime.Height = 12
        lbl_RemainTime.Left = 299
        lbl_RemainTime.Top = 216
        lbl_RemainTime.Width = 150

        lbl_Per.Height = 13
        lbl_Per.Left = 24
        lbl_Per.Top = 250
        lbl_Per.Width = 200

        lbl_Downsize.Height = 12
        lbl_Downsize.Left = 254
        lbl_Downsize.Top = 250
        lbl_Downsize.Width = 192

        '===============================
        ' Canel
        '===============================
        img_Cancel.Height = 28
        img_Cancel.Left = 197
        img_Cancel.Top = 283
        img_Cancel.Width = 77

        '======================================================================
        ' Progress Bar Setting
        '======================================================================
        Pic_PicPrg.Height = 8
        Pic_PicPrg.Left = 19
        Pic_PicPrg.Top = 235
        Pic_PicPrg.Width = 434

        ' For a Korean user this yields the application folder followed by \html\img\kor; any
        ' other language uses eng.
        Img_Full_Path = My.Application.Info.DirectoryPath & "\html\img\" & Img_Full_Path
        Me.BackgroundImageLayout = Windows.Forms.ImageLayout.None
        Me.BackgroundImage = Image.FromFile(Img_Full_Path & "\pd_main.bmp")

        '20080710
        img_Cancel.Image = Image.FromFile(Img_Full_Path & "\b_close.jpg")
        ' Slot 0 holds the normal cancel image and slot 1 the hover image; the MouseMove handlers
        ' swap between them.
        img_Cancel_o(0).Image = Image.FromFile(Img_Full_Path & "\b_close.jpg")
        img_Cancel_o(1).Image = Image.FromFile(Img_Full_Path & "\b_close_o.jpg")

        ' Resetting the counter makes the animation start from the first frame, ic1_1.
        Img_AniCnt = 0
        img_AAni(0).Image = Image.FromFile(Img_Full_Path & "\ic1_1.bmp")
        img_AAni(1).Image = Image.FromFile(Img_Full_Path & "\ic1_2.bmp")
        img_AAni(2).Image = Image.FromFile(Img_Full_Path & "\ic1_3.bmp")
        img_AAni(3).Image = Image.FromFile(Img_Full_Path & "\ic1_4.bmp")

        Timer_Ani.Enabled = True

        Me.Text = Get_Web_Total_Setup_Message("title_msg1")

        '=======================================
        'form size....
        '=======================================
        fX = My.Computer.Screen.WorkingArea.Width
        fY = My.Computer.Screen.WorkingArea.Height

        Me.Width = 472
        Me.Height = 322

        ' The layered style is applied before Trans_FormW, which receives magenta and the same 472
        ' by 322 size set above.
        MakeWindowLayered(Me.Handle.ToInt32)

        '=====================================================================
        'form trans
        '=====================================================================
        Trans_FormW(Me, RGB(255, 0, 255), 472, 322)
        ' SWP_NOMOVE Or SWP_NOSIZE keeps the current size and position, so 0,0,10,10 are ignored.
        ' Timer1_Tick later drops the topmost state.
        SetWindowPos(Me.Handle.ToInt32, HWND_TOPMOST, 0, 0, 10, 10, SWP_NOMOVE Or SWP_NOSIZE)

        '================================================================
        'form position
        '================================================================
        Me.Left = fX - Me.Width
        ' Width and Height must be set first. On a 1920 by 1040 working area the form lands at
        ' Left 1448 and Top 718.
        Me.Top = fY - Me.Height

        ' Timer1 runs once and finishes the setup: topmost state, label colors and label
        ' visibility.
        Timer1.Enabled = True

        ' 2008807
        bDownShow = False
    End Sub

    Private Sub frmDownTmp_MouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' The position is kept in twips and converted back to pixels in MouseMove, matching the
        ' units of mouseX and mouseY.
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = VB6.PixelsToTwipsY(eventArgs.Y)

        Call Frm_Mouse_Drag(1)
        mouseX = X
        mouseY = Y
    End Sub

    ''' <summary>
    ''' Any movement over the form's body restores the normal cancel image and undoes the hover
    ''' image set in img_Cancel_MouseMove.
    ''' </summary>
    Private Sub frmDownTmp_MouseMove(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim X As Single = VB6.PixelsToTwipsX(eventArgs.X)
        Dim Y As Single = VB6.PixelsToTwipsY(eventArgs.Y)

        '20080710
        img_Cancel.Image = img_Cancel_o(0).Image

        If Moving Then
            ' The new Left is the current Left plus the pointer's offset from the press point. If
            ' the pointer moves 5 pixels right, the form follows by 5, so the grab point stays
            ' under the cursor. Only X and Y are applied, and the 0, 0 size is ignored.
            Me.SetBounds(VB6.TwipsToPixelsX(VB6.PixelsToTwipsX(Me.Left) + X - mouseX), VB6.TwipsToPixelsY(VB6.PixelsToTwipsY(Me.Top) + Y - mouseY), 0, 0, Windows.Forms.BoundsSpecified.X Or Windows.Forms.BoundsSpecified.Y)
        End If
    End Sub

    Private Sub frmDownTmp_MouseUp(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        Call Frm_Mouse_Drag(0)
    End Sub
    '============================================
    'Form button event
    '============================================
    Private Sub img_Cancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles img_Cancel.Click
        '20080728
        g_Set_Ini("userinfo", "current", "", "")
        ' The form is hidden, not closed, and frmVisible is reset, so the same instance can be
        ' shown again.
        g_Set_Ini("userinfo", "work_user", "", "")
        frmVisible = False
        Me.Hide()
    End Sub

    Private Sub img_Cancel_MouseMove(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles img_Cancel.MouseMove
        img_Cancel.Cursor = System.Windows.Forms.Cursors.Hand

        ' The hover image stays until the pointer moves over the form's body again.
        img_Cancel.Image = img_Cancel_o(1).Image
    End Sub

    Private Sub Img_Exit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Img_Exit.Click
        ' The exit image runs the same steps as Cancel.
        img_Cancel_Click(img_Cancel, New System.EventArgs())
    End Sub

    Private Sub Img_Exit_MouseMove(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Img_Exit.MouseMove
        Img_Exit.Cursor = System.Windows.Forms.Cursors.Hand
    End Sub
    '======================================
    'Timer event
    '======================================
    Private Sub Timer_Ani_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer_Ani.Tick
        ' Each tick processes pending messages and sleeps 10 ms on the UI thread before showing
        ' the next frame.
        System.Windows.Forms.Application.DoEvents()
        System.Threading.Thread.Sleep(10)
        img_MAni.Image = img_AAni(Img_AniCnt).Image
        Img_AniCnt = Img_AniCnt + 1
        ' The counter wraps after frame 3, giving the order 0, 1, 2, 3, 0.
        If Img_AniCnt > 3 Then
            Img_AniCnt = 0
        End If
    End Sub

    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        ' Disabling the timer first makes this handler run only once.
        Timer1.Enabled = False
        '=============================================
        ' Form top.
        '=============================================
        SetWindowPos(Me.Handle.ToInt32, HWND_NOTOPMOST, 0, 0, 10, 10, SWP_NOMOVE Or SWP_NOSIZE)

        '=========================================
        'Label color
        '=========================================
        lbl_label.ForeColor = System.Drawing.ColorTranslator.FromOle(RGB(113, 113, 113))
        lbl_downPro.ForeColor = System.Drawing.ColorTranslator.FromOle(RGB(84, 84, 84))
        lbl_Per.ForeColor = System.Drawing.ColorTranslator.FromOle(RGB(84, 84, 84))
        lbl_RemainTime.ForeColor = System.Drawing.ColorTranslator.FromOle(RGB(84, 84, 84))
        lbl_Downsize.ForeColor = System.Drawing.ColorTranslator.FromOle(RGB(84, 84, 84))

        ' RGB builds an OLE color value, and ColorTranslator.FromOle turns it back into a Color.
        Title_List.BackColor = System.Drawing.ColorTranslator.FromOle(RGB(250, 250, 250))

        ' The labels are made visible only after their colors are set in this tick.
        lbl_label.Visible = True
        lbl_Title.Visible = True
        lbl_downPro.Visible = True
        lbl_Downsize.Visible = True
    End Sub

    Private Sub Title_List_Enter(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles Title_List.Enter
        ' Entering the list, pressing a key in it or clicking it moves focus to Txt_DownTmp, so
        ' Title_List does not keep the focus.
        Txt_DownTmp.Focus()
    End Sub
    Private Sub Title_List_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Title_List.KeyDown
        Txt_DownTmp.Focus()
    End Sub
    Private Sub Title_List_MouseDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Title_List.MouseDown
        Txt_DownTmp.Focus()
    End Sub
    Private Sub Title_List_MouseMove(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Title_List.MouseMove
        ' The list always shows the arrow cursor.
        Title_List.Cursor = System.Windows.Forms.Cursors.Arrow
    End Sub
End Class
