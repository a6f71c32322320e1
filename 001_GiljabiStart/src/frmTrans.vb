' Draws a 335 by 146 backdrop at 0.6 opacity behind frmMSGShow, 12 pixels wider and 14 taller, so
' placing it 6 left and 7 above leaves an even border around the popup. Load reads frmMSGShow's
' position, so it must run after the popup reaches its final spot. Timer2 hides the backdrop while
' a drag keeps Frm_Down_Check set, then on release realigns it, shows it and stops itself.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Friend Class frmTrans
	Inherits System.Windows.Forms.Form
    Dim Img_Full_Path As String

	Private Sub frmTrans_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		On Error Resume Next

		If User_Lang = "Korean" Then
			Img_Full_Path = "kor"
		Else
			Img_Full_Path = "eng"
		End If
        Img_Full_Path = Inst_Path & "html\img\" & Img_Full_Path
		BackgroundImageLayout = ImageLayout.None
        BackgroundImage = System.Drawing.Image.FromFile(Img_Full_Path & "\tp_back_1.bmp")
		Width = 335
        Height = 146
        Me.Left = frmMSGShow.Left - 6
        Me.Top = frmMSGShow.Top - 7
		MakeWindowLayered(Me.Handle.ToInt32)
		g_TransparentWindow(Me, Me.Left, Me.Top, 0.6!)
        Trans_FormW(Me, RGB(255, 0, 255), 335, 146)
        SetWindowPos(Me.Handle.ToInt32, HWND_TOPMOST, 0, 0, 10, 10, SWP_NOMOVE Or SWP_NOSIZE)
	End Sub
	
	Private Sub Timer2_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer2.Tick

        System.Windows.Forms.Application.DoEvents()
		If Frm_Down_Check = True Then
			Me.Hide()
		Else
			Timer2.Enabled = False
            Me.Left = frmMSGShow.Left - 6
            Me.Top = frmMSGShow.Top - 7
			Me.Show()
		End If
	End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

    End Sub
End Class
