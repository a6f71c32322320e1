<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMSGShow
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
    Public WithEvents Timer1 As System.Windows.Forms.Timer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMSGShow))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.lbl_Msg = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.ImgExit = New System.Windows.Forms.PictureBox
        CType(Me.ImgExit, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Timer1
        '
        Me.Timer1.Interval = 10
        '
        'lbl_Msg
        '
        Me.lbl_Msg.BackColor = System.Drawing.Color.Transparent
        Me.lbl_Msg.Cursor = System.Windows.Forms.Cursors.Default
        Me.lbl_Msg.ForeColor = System.Drawing.Color.Black
        Me.lbl_Msg.Location = New System.Drawing.Point(12, 69)
        Me.lbl_Msg.Name = "lbl_Msg"
        Me.lbl_Msg.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lbl_Msg.Size = New System.Drawing.Size(301, 51)
        Me.lbl_Msg.TabIndex = 0
        Me.lbl_Msg.Text = "SELSALIO Intelligent Update가 새로운 업데이트를 준비하였습니다. 다운로드 하려면 여기를 누르십" & _
            "시오."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Cursor = System.Windows.Forms.Cursors.Default
        Me.Label2.Font = New System.Drawing.Font("굴림", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(129, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label2.Location = New System.Drawing.Point(12, 47)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Label2.Size = New System.Drawing.Size(303, 12)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "새로운 업데이트를 다운로드할 준비가 되었습니다."
        '
        'ImgExit
        '
        Me.ImgExit.BackColor = System.Drawing.Color.Transparent
        Me.ImgExit.Location = New System.Drawing.Point(294, 8)
        Me.ImgExit.Name = "ImgExit"
        Me.ImgExit.Size = New System.Drawing.Size(19, 17)
        Me.ImgExit.TabIndex = 3
        Me.ImgExit.TabStop = False
        '
        'frmMSGShow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(444, 249)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lbl_Msg)
        Me.Controls.Add(Me.ImgExit)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMSGShow"
        Me.ShowInTaskbar = False
        Me.Text = "SELSALIO  Intelligent  Update."
        Me.TopMost = True
        Me.TransparencyKey = System.Drawing.Color.Magenta
        CType(Me.ImgExit, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents lbl_Msg As System.Windows.Forms.Label
    Public WithEvents Label2 As System.Windows.Forms.Label
    Public WithEvents ImgExit As System.Windows.Forms.PictureBox
#End Region 
End Class
