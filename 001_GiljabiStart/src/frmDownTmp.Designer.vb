Option Strict Off
Option Explicit On
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmDownTmp
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents Pic_PicPrg As System.Windows.Forms.PictureBox
	Public WithEvents Timer_Ani As System.Windows.Forms.Timer
	Public WithEvents Txt_DownTmp As System.Windows.Forms.TextBox

    Public WithEvents picProgress As System.Windows.Forms.PictureBox
	Public WithEvents List4 As System.Windows.Forms.ListBox
	Public WithEvents List3 As System.Windows.Forms.ListBox
    Public WithEvents Timer1 As System.Windows.Forms.Timer
    Public WithEvents Text2 As System.Windows.Forms.TextBox
    Public WithEvents List2 As System.Windows.Forms.ListBox
    Public WithEvents List1 As System.Windows.Forms.ListBox
    Public WithEvents Text1 As System.Windows.Forms.TextBox
    Public WithEvents Title_List As System.Windows.Forms.RichTextBox

    Public WithEvents Imgcur As System.Windows.Forms.PictureBox
	Public WithEvents _img_AAni_3 As System.Windows.Forms.PictureBox
	Public WithEvents _img_AAni_2 As System.Windows.Forms.PictureBox
	Public WithEvents _img_AAni_1 As System.Windows.Forms.PictureBox
	Public WithEvents _img_AAni_0 As System.Windows.Forms.PictureBox
	Public WithEvents img_MAni As System.Windows.Forms.PictureBox
	Public WithEvents lbl_installPro As System.Windows.Forms.Label
	Public WithEvents lbl_Remain As System.Windows.Forms.Label
	Public WithEvents _img_Cancel_o_0 As System.Windows.Forms.PictureBox
	Public WithEvents _img_Cancel_o_1 As System.Windows.Forms.PictureBox
	Public WithEvents lbl_label As System.Windows.Forms.Label
	Public WithEvents lbl_Title As System.Windows.Forms.Label
	Public WithEvents lbl_Per As System.Windows.Forms.Label
	Public WithEvents lbl_downPro As System.Windows.Forms.Label
	Public WithEvents lbl_Downsize As System.Windows.Forms.Label
	Public WithEvents lbl_RemainTime As System.Windows.Forms.Label
    Public WithEvents img_Cancel As System.Windows.Forms.PictureBox
	Public WithEvents Img_Exit As System.Windows.Forms.PictureBox
    Public WithEvents img_AAni As Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray
    Public WithEvents img_Cancel_o As Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDownTmp))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Pic_PicPrg = New System.Windows.Forms.PictureBox
        Me.Timer_Ani = New System.Windows.Forms.Timer(Me.components)
        Me.Txt_DownTmp = New System.Windows.Forms.TextBox
        Me.picProgress = New System.Windows.Forms.PictureBox
        Me.List4 = New System.Windows.Forms.ListBox
        Me.List3 = New System.Windows.Forms.ListBox
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Text2 = New System.Windows.Forms.TextBox
        Me.List2 = New System.Windows.Forms.ListBox
        Me.List1 = New System.Windows.Forms.ListBox
        Me.Text1 = New System.Windows.Forms.TextBox
        Me.Title_List = New System.Windows.Forms.RichTextBox
        Me.Imgcur = New System.Windows.Forms.PictureBox
        Me._img_AAni_3 = New System.Windows.Forms.PictureBox
        Me._img_AAni_2 = New System.Windows.Forms.PictureBox
        Me._img_AAni_1 = New System.Windows.Forms.PictureBox
        Me._img_AAni_0 = New System.Windows.Forms.PictureBox
        Me.img_MAni = New System.Windows.Forms.PictureBox
        Me.lbl_installPro = New System.Windows.Forms.Label
        Me.lbl_Remain = New System.Windows.Forms.Label
        Me._img_Cancel_o_0 = New System.Windows.Forms.PictureBox
        Me._img_Cancel_o_1 = New System.Windows.Forms.PictureBox
        Me.lbl_label = New System.Windows.Forms.Label
        Me.lbl_Title = New System.Windows.Forms.Label
        Me.lbl_Per = New System.Windows.Forms.Label
        Me.lbl_downPro = New System.Windows.Forms.Label
        Me.lbl_Downsize = New System.Windows.Forms.Label
        Me.lbl_RemainTime = New System.Windows.Forms.Label
        Me.img_Cancel = New System.Windows.Forms.PictureBox
        Me.Img_Exit = New System.Windows.Forms.PictureBox
        Me.img_AAni = New Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray(Me.components)
        Me.img_Cancel_o = New Microsoft.VisualBasic.Compatibility.VB6.PictureBoxArray(Me.components)
        CType(Me.Pic_PicPrg, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Imgcur, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._img_AAni_3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._img_AAni_2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._img_AAni_1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._img_AAni_0, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.img_MAni, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._img_Cancel_o_0, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me._img_Cancel_o_1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.img_Cancel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Img_Exit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.img_AAni, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.img_Cancel_o, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Pic_PicPrg
        '
        Me.Pic_PicPrg.BackColor = System.Drawing.SystemColors.Window
        Me.Pic_PicPrg.Cursor = System.Windows.Forms.Cursors.Default
        Me.Pic_PicPrg.ForeColor = System.Drawing.SystemColors.InactiveCaption
        Me.Pic_PicPrg.Image = CType(resources.GetObject("Pic_PicPrg.Image"), System.Drawing.Image)
        Me.Pic_PicPrg.Location = New System.Drawing.Point(19, 235)
        Me.Pic_PicPrg.Name = "Pic_PicPrg"
        Me.Pic_PicPrg.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Pic_PicPrg.Size = New System.Drawing.Size(434, 8)
        Me.Pic_PicPrg.TabIndex = 17
        Me.Pic_PicPrg.TabStop = False
        Me.Pic_PicPrg.Visible = False
        '
        'Timer_Ani
        '
        Me.Timer_Ani.Interval = 250
        '
        'Txt_DownTmp
        '
        Me.Txt_DownTmp.AcceptsReturn = True
        Me.Txt_DownTmp.BackColor = System.Drawing.SystemColors.Window
        Me.Txt_DownTmp.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Txt_DownTmp.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Txt_DownTmp.Location = New System.Drawing.Point(480, 352)
        Me.Txt_DownTmp.MaxLength = 0
        Me.Txt_DownTmp.Name = "Txt_DownTmp"
        Me.Txt_DownTmp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Txt_DownTmp.Size = New System.Drawing.Size(89, 21)
        Me.Txt_DownTmp.TabIndex = 14
        Me.Txt_DownTmp.Text = "Text2"
        '
        'picProgress
        '
        Me.picProgress.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.picProgress.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picProgress.Cursor = System.Windows.Forms.Cursors.Default
        Me.picProgress.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.picProgress.Location = New System.Drawing.Point(32, 376)
        Me.picProgress.Name = "picProgress"
        Me.picProgress.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picProgress.Size = New System.Drawing.Size(434, 8)
        Me.picProgress.TabIndex = 6
        Me.picProgress.TabStop = False
        Me.picProgress.Visible = False
        '
        'List4
        '
        Me.List4.BackColor = System.Drawing.SystemColors.Window
        Me.List4.Cursor = System.Windows.Forms.Cursors.Default
        Me.List4.ForeColor = System.Drawing.SystemColors.WindowText
        Me.List4.ItemHeight = 12
        Me.List4.Location = New System.Drawing.Point(448, 392)
        Me.List4.Name = "List4"
        Me.List4.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.List4.Size = New System.Drawing.Size(121, 136)
        Me.List4.Sorted = True
        Me.List4.TabIndex = 5
        '
        'List3
        '
        Me.List3.BackColor = System.Drawing.SystemColors.Window
        Me.List3.Cursor = System.Windows.Forms.Cursors.Default
        Me.List3.ForeColor = System.Drawing.SystemColors.WindowText
        Me.List3.ItemHeight = 12
        Me.List3.Location = New System.Drawing.Point(288, 392)
        Me.List3.Name = "List3"
        Me.List3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.List3.Size = New System.Drawing.Size(145, 136)
        Me.List3.TabIndex = 4
        '
        'Timer1
        '
        '
        'Text2
        '
        Me.Text2.AcceptsReturn = True
        Me.Text2.BackColor = System.Drawing.SystemColors.Window
        Me.Text2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Text2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Text2.Location = New System.Drawing.Point(272, 544)
        Me.Text2.MaxLength = 0
        Me.Text2.Multiline = True
        Me.Text2.Name = "Text2"
        Me.Text2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text2.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.Text2.Size = New System.Drawing.Size(337, 73)
        Me.Text2.TabIndex = 3
        Me.Text2.Text = "Text2"
        Me.Text2.WordWrap = False
        '
        'List2
        '
        Me.List2.BackColor = System.Drawing.SystemColors.Window
        Me.List2.Cursor = System.Windows.Forms.Cursors.Default
        Me.List2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.List2.ItemHeight = 12
        Me.List2.Location = New System.Drawing.Point(168, 392)
        Me.List2.Name = "List2"
        Me.List2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.List2.Size = New System.Drawing.Size(113, 136)
        Me.List2.TabIndex = 1
        '
        'List1
        '
        Me.List1.BackColor = System.Drawing.SystemColors.Window
        Me.List1.Cursor = System.Windows.Forms.Cursors.Default
        Me.List1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.List1.ItemHeight = 12
        Me.List1.Location = New System.Drawing.Point(72, 392)
        Me.List1.Name = "List1"
        Me.List1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.List1.Size = New System.Drawing.Size(137, 136)
        Me.List1.TabIndex = 2
        '
        'Text1
        '
        Me.Text1.AcceptsReturn = True
        Me.Text1.BackColor = System.Drawing.SystemColors.Window
        Me.Text1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Text1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Text1.Location = New System.Drawing.Point(160, 456)
        Me.Text1.MaxLength = 0
        Me.Text1.Name = "Text1"
        Me.Text1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text1.Size = New System.Drawing.Size(225, 21)
        Me.Text1.TabIndex = 0
        Me.Text1.Text = "Text1"
        '
        'Title_List
        '
        Me.Title_List.BackColor = System.Drawing.SystemColors.HighlightText
        Me.Title_List.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Title_List.Font = New System.Drawing.Font("굴림", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.Title_List.ForeColor = System.Drawing.Color.DimGray
        Me.Title_List.Location = New System.Drawing.Point(17, 110)
        Me.Title_List.Name = "Title_List"
        Me.Title_List.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.Title_List.Size = New System.Drawing.Size(438, 92)
        Me.Title_List.TabIndex = 7
        Me.Title_List.Text = ""
        Me.Title_List.Visible = False
        '
        'Imgcur
        '
        Me.Imgcur.Cursor = System.Windows.Forms.Cursors.Default
        Me.Imgcur.Image = CType(resources.GetObject("Imgcur.Image"), System.Drawing.Image)
        Me.Imgcur.Location = New System.Drawing.Point(32, 352)
        Me.Imgcur.Name = "Imgcur"
        Me.Imgcur.Size = New System.Drawing.Size(32, 32)
        Me.Imgcur.TabIndex = 20
        Me.Imgcur.TabStop = False
        Me.Imgcur.Visible = False
        '
        '_img_AAni_3
        '
        Me._img_AAni_3.Cursor = System.Windows.Forms.Cursors.Default
        Me.img_AAni.SetIndex(Me._img_AAni_3, CType(3, Short))
        Me._img_AAni_3.Location = New System.Drawing.Point(595, 456)
        Me._img_AAni_3.Name = "_img_AAni_3"
        Me._img_AAni_3.Size = New System.Drawing.Size(32, 32)
        Me._img_AAni_3.TabIndex = 21
        Me._img_AAni_3.TabStop = False
        '
        '_img_AAni_2
        '
        Me._img_AAni_2.Cursor = System.Windows.Forms.Cursors.Default
        Me.img_AAni.SetIndex(Me._img_AAni_2, CType(2, Short))
        Me._img_AAni_2.Location = New System.Drawing.Point(595, 379)
        Me._img_AAni_2.Name = "_img_AAni_2"
        Me._img_AAni_2.Size = New System.Drawing.Size(32, 32)
        Me._img_AAni_2.TabIndex = 22
        Me._img_AAni_2.TabStop = False
        '
        '_img_AAni_1
        '
        Me._img_AAni_1.Cursor = System.Windows.Forms.Cursors.Default
        Me.img_AAni.SetIndex(Me._img_AAni_1, CType(1, Short))
        Me._img_AAni_1.Location = New System.Drawing.Point(595, 494)
        Me._img_AAni_1.Name = "_img_AAni_1"
        Me._img_AAni_1.Size = New System.Drawing.Size(32, 32)
        Me._img_AAni_1.TabIndex = 23
        Me._img_AAni_1.TabStop = False
        '
        '_img_AAni_0
        '
        Me._img_AAni_0.Cursor = System.Windows.Forms.Cursors.Default
        Me.img_AAni.SetIndex(Me._img_AAni_0, CType(0, Short))
        Me._img_AAni_0.Location = New System.Drawing.Point(595, 417)
        Me._img_AAni_0.Name = "_img_AAni_0"
        Me._img_AAni_0.Size = New System.Drawing.Size(32, 32)
        Me._img_AAni_0.TabIndex = 24
        Me._img_AAni_0.TabStop = False
        '
        'img_MAni
        '
        Me.img_MAni.Cursor = System.Windows.Forms.Cursors.Default
        Me.img_MAni.Location = New System.Drawing.Point(38, 62)
        Me.img_MAni.Name = "img_MAni"
        Me.img_MAni.Size = New System.Drawing.Size(32, 32)
        Me.img_MAni.TabIndex = 25
        Me.img_MAni.TabStop = False
        '
        'lbl_installPro
        '
        Me.lbl_installPro.AutoSize = True
        Me.lbl_installPro.BackColor = System.Drawing.Color.Transparent
        Me.lbl_installPro.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbl_installPro.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbl_installPro.Location = New System.Drawing.Point(88, 368)
        Me.lbl_installPro.Name = "lbl_installPro"
        Me.lbl_installPro.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl_installPro.Size = New System.Drawing.Size(65, 12)
        Me.lbl_installPro.TabIndex = 16
        Me.lbl_installPro.Text = "설치 과정 :"
        Me.lbl_installPro.Visible = False
        '
        'lbl_Remain
        '
        Me.lbl_Remain.AutoSize = True
        Me.lbl_Remain.BackColor = System.Drawing.Color.Transparent
        Me.lbl_Remain.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbl_Remain.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbl_Remain.Location = New System.Drawing.Point(352, 352)
        Me.lbl_Remain.Name = "lbl_Remain"
        Me.lbl_Remain.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl_Remain.Size = New System.Drawing.Size(29, 12)
        Me.lbl_Remain.TabIndex = 15
        Me.lbl_Remain.Text = "남음"
        Me.lbl_Remain.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lbl_Remain.Visible = False
        '
        '_img_Cancel_o_0
        '
        Me._img_Cancel_o_0.Cursor = System.Windows.Forms.Cursors.Default
        Me.img_Cancel_o.SetIndex(Me._img_Cancel_o_0, CType(0, Short))
        Me._img_Cancel_o_0.Location = New System.Drawing.Point(0, 392)
        Me._img_Cancel_o_0.Name = "_img_Cancel_o_0"
        Me._img_Cancel_o_0.Size = New System.Drawing.Size(77, 28)
        Me._img_Cancel_o_0.TabIndex = 26
        Me._img_Cancel_o_0.TabStop = False
        '
        '_img_Cancel_o_1
        '
        Me._img_Cancel_o_1.Cursor = System.Windows.Forms.Cursors.Default
        Me.img_Cancel_o.SetIndex(Me._img_Cancel_o_1, CType(1, Short))
        Me._img_Cancel_o_1.Location = New System.Drawing.Point(0, 360)
        Me._img_Cancel_o_1.Name = "_img_Cancel_o_1"
        Me._img_Cancel_o_1.Size = New System.Drawing.Size(77, 28)
        Me._img_Cancel_o_1.TabIndex = 27
        Me._img_Cancel_o_1.TabStop = False
        '
        'lbl_label
        '
        Me.lbl_label.AutoEllipsis = True
        Me.lbl_label.BackColor = System.Drawing.Color.Transparent
        Me.lbl_label.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbl_label.Font = New System.Drawing.Font("굴림", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.lbl_label.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbl_label.Location = New System.Drawing.Point(96, 60)
        Me.lbl_label.Name = "lbl_label"
        Me.lbl_label.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl_label.Size = New System.Drawing.Size(357, 34)
        Me.lbl_label.TabIndex = 13
        Me.lbl_label.Text = "사용자의 컴퓨터에있는것은무엇"
        Me.lbl_label.Visible = False
        '
        'lbl_Title
        '
        Me.lbl_Title.AutoSize = True
        Me.lbl_Title.BackColor = System.Drawing.Color.Transparent
        Me.lbl_Title.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbl_Title.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbl_Title.Location = New System.Drawing.Point(15, 106)
        Me.lbl_Title.Name = "lbl_Title"
        Me.lbl_Title.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl_Title.Size = New System.Drawing.Size(0, 12)
        Me.lbl_Title.TabIndex = 12
        Me.lbl_Title.Visible = False
        '
        'lbl_Per
        '
        Me.lbl_Per.BackColor = System.Drawing.Color.Transparent
        Me.lbl_Per.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbl_Per.Font = New System.Drawing.Font("굴림", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.lbl_Per.ForeColor = System.Drawing.Color.Black
        Me.lbl_Per.Location = New System.Drawing.Point(24, 250)
        Me.lbl_Per.Name = "lbl_Per"
        Me.lbl_Per.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl_Per.Size = New System.Drawing.Size(200, 13)
        Me.lbl_Per.TabIndex = 11
        Me.lbl_Per.Text = "0"
        '
        'lbl_downPro
        '
        Me.lbl_downPro.BackColor = System.Drawing.Color.Transparent
        Me.lbl_downPro.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbl_downPro.Font = New System.Drawing.Font("굴림", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.lbl_downPro.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbl_downPro.Location = New System.Drawing.Point(24, 216)
        Me.lbl_downPro.Name = "lbl_downPro"
        Me.lbl_downPro.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl_downPro.Size = New System.Drawing.Size(250, 16)
        Me.lbl_downPro.TabIndex = 10
        Me.lbl_downPro.Text = "Download progress"
        Me.lbl_downPro.Visible = False
        '
        'lbl_Downsize
        '
        Me.lbl_Downsize.BackColor = System.Drawing.Color.Transparent
        Me.lbl_Downsize.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbl_Downsize.Font = New System.Drawing.Font("굴림", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.lbl_Downsize.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbl_Downsize.Location = New System.Drawing.Point(254, 250)
        Me.lbl_Downsize.Name = "lbl_Downsize"
        Me.lbl_Downsize.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl_Downsize.Size = New System.Drawing.Size(199, 13)
        Me.lbl_Downsize.TabIndex = 9
        Me.lbl_Downsize.Text = "0"
        Me.lbl_Downsize.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lbl_RemainTime
        '
        Me.lbl_RemainTime.BackColor = System.Drawing.Color.Transparent
        Me.lbl_RemainTime.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbl_RemainTime.Font = New System.Drawing.Font("굴림", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.lbl_RemainTime.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lbl_RemainTime.Location = New System.Drawing.Point(299, 216)
        Me.lbl_RemainTime.Name = "lbl_RemainTime"
        Me.lbl_RemainTime.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl_RemainTime.Size = New System.Drawing.Size(150, 13)
        Me.lbl_RemainTime.TabIndex = 8
        Me.lbl_RemainTime.Text = "0"
        Me.lbl_RemainTime.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lbl_RemainTime.Visible = False
        '
        'img_Cancel
        '
        Me.img_Cancel.Cursor = System.Windows.Forms.Cursors.Default
        Me.img_Cancel.Location = New System.Drawing.Point(197, 283)
        Me.img_Cancel.Name = "img_Cancel"
        Me.img_Cancel.Size = New System.Drawing.Size(77, 28)
        Me.img_Cancel.TabIndex = 28
        Me.img_Cancel.TabStop = False
        '
        'Img_Exit
        '
        Me.Img_Exit.BackColor = System.Drawing.Color.Transparent
        Me.Img_Exit.Cursor = System.Windows.Forms.Cursors.Default
        Me.Img_Exit.Location = New System.Drawing.Point(444, 14)
        Me.Img_Exit.Name = "Img_Exit"
        Me.Img_Exit.Size = New System.Drawing.Size(17, 15)
        Me.Img_Exit.TabIndex = 29
        Me.Img_Exit.TabStop = False
        '
        'frmDownTmp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(639, 616)
        Me.Controls.Add(Me.Img_Exit)
        Me.Controls.Add(Me.Pic_PicPrg)
        Me.Controls.Add(Me.Txt_DownTmp)
        Me.Controls.Add(Me.picProgress)
        Me.Controls.Add(Me.List4)
        Me.Controls.Add(Me.List3)
        Me.Controls.Add(Me.Text2)
        Me.Controls.Add(Me.List2)
        Me.Controls.Add(Me.List1)
        Me.Controls.Add(Me.Text1)
        Me.Controls.Add(Me.Title_List)
        Me.Controls.Add(Me.Imgcur)
        Me.Controls.Add(Me._img_AAni_3)
        Me.Controls.Add(Me._img_AAni_2)
        Me.Controls.Add(Me._img_AAni_1)
        Me.Controls.Add(Me._img_AAni_0)
        Me.Controls.Add(Me.img_MAni)
        Me.Controls.Add(Me.lbl_installPro)
        Me.Controls.Add(Me.lbl_Remain)
        Me.Controls.Add(Me._img_Cancel_o_0)
        Me.Controls.Add(Me._img_Cancel_o_1)
        Me.Controls.Add(Me.lbl_label)
        Me.Controls.Add(Me.lbl_Title)
        Me.Controls.Add(Me.lbl_Per)
        Me.Controls.Add(Me.lbl_downPro)
        Me.Controls.Add(Me.lbl_Downsize)
        Me.Controls.Add(Me.lbl_RemainTime)
        Me.Controls.Add(Me.img_Cancel)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDownTmp"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.Text = "File Downloading"
        Me.TopMost = True
        Me.TransparencyKey = System.Drawing.Color.Magenta
        CType(Me.Pic_PicPrg, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picProgress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Imgcur, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._img_AAni_3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._img_AAni_2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._img_AAni_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._img_AAni_0, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.img_MAni, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._img_Cancel_o_0, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me._img_Cancel_o_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.img_Cancel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Img_Exit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.img_AAni, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.img_Cancel_o, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
