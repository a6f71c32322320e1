<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmMain
#Region "Windows Form 디자이너에서 생성한 코드 "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        '이 호출은 Windows 폼 디자이너에 필요합니다.
        InitializeComponent()
    End Sub
    'Form은 Dispose를 재정의하여 구성 요소 목록을 정리합니다.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    'Windows 폼 디자이너에 필요합니다.
    Private components As System.ComponentModel.IContainer
    Public WithEvents Timer_FStart As System.Windows.Forms.Timer
    Public WithEvents List1 As System.Windows.Forms.ListBox
    Public WithEvents Text2 As System.Windows.Forms.TextBox
    Public WithEvents picTemp As System.Windows.Forms.PictureBox
    Public WithEvents Text1 As System.Windows.Forms.TextBox
    '참고: 다음 프로시저는 Windows 폼 디자이너에 필요합니다.
    '수정하려면 Windows 폼 디자이너를 사용하십시오.  
    '코드 편집기를 사용하여 수정하지 마십시오.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.Timer_FStart = New System.Windows.Forms.Timer(components)
        Me.List1 = New System.Windows.Forms.ListBox
        Me.Text2 = New System.Windows.Forms.TextBox
        Me.picTemp = New System.Windows.Forms.PictureBox
        Me.Text1 = New System.Windows.Forms.TextBox
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnu_Prg_Info = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_Line = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_Gil_Run = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_Opt = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_AlarmExcl = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_Line1 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_down_pause = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_down_cancel = New System.Windows.Forms.ToolStripMenuItem
        Me.mnu_Line2 = New System.Windows.Forms.ToolStripSeparator
        Me.mnu_Exit = New System.Windows.Forms.ToolStripMenuItem
        Me.NotifyIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.Label1 = New System.Windows.Forms.Label
        Me.tmrTimeCheck = New System.Windows.Forms.Timer(Me.components)
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer4 = New System.Windows.Forms.Timer(Me.components)
        CType(Me.picTemp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'List1
        '
        Me.List1.BackColor = System.Drawing.SystemColors.Window
        Me.List1.Cursor = System.Windows.Forms.Cursors.Default
        Me.List1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.List1.ItemHeight = 12
        Me.List1.Location = New System.Drawing.Point(368, 40)
        Me.List1.Name = "List1"
        Me.List1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.List1.Size = New System.Drawing.Size(265, 136)
        Me.List1.TabIndex = 3
        Me.List1.Visible = False
        '
        'Text2
        '
        Me.Text2.AcceptsReturn = True
        Me.Text2.BackColor = System.Drawing.SystemColors.Window
        Me.Text2.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Text2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Text2.Location = New System.Drawing.Point(312, 248)
        Me.Text2.MaxLength = 0
        Me.Text2.Multiline = True
        Me.Text2.Name = "Text2"
        Me.Text2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text2.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.Text2.Size = New System.Drawing.Size(297, 89)
        Me.Text2.TabIndex = 2
        Me.Text2.Text = "Text2"
        Me.Text2.WordWrap = False
        '
        'picTemp
        '
        Me.picTemp.BackColor = System.Drawing.SystemColors.Control
        Me.picTemp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picTemp.Cursor = System.Windows.Forms.Cursors.Default
        Me.picTemp.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picTemp.Location = New System.Drawing.Point(288, 344)
        Me.picTemp.Name = "picTemp"
        Me.picTemp.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picTemp.Size = New System.Drawing.Size(81, 73)
        Me.picTemp.TabIndex = 1
        Me.picTemp.TabStop = False
        Me.picTemp.Visible = False
        '
        'Text1
        '
        Me.Text1.AcceptsReturn = True
        Me.Text1.BackColor = System.Drawing.SystemColors.Window
        Me.Text1.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.Text1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Text1.Location = New System.Drawing.Point(64, 384)
        Me.Text1.MaxLength = 0
        Me.Text1.Name = "Text1"
        Me.Text1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text1.Size = New System.Drawing.Size(177, 21)
        Me.Text1.TabIndex = 0
        Me.Text1.Text = "Text1"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnu_Prg_Info, Me.mnu_Line, Me.mnu_Gil_Run, Me.mnu_Opt, Me.mnu_AlarmExcl, Me.mnu_Line1, Me.mnu_down_pause, Me.mnu_down_cancel, Me.mnu_Line2, Me.mnu_Exit})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(214, 176)
        '
        'mnu_Prg_Info
        '
        Me.mnu_Prg_Info.Name = "mnu_Prg_Info"
        Me.mnu_Prg_Info.Size = New System.Drawing.Size(213, 22)
        Me.mnu_Prg_Info.Text = "프로그램 정보1"
        '
        'mnu_Line
        '
        Me.mnu_Line.Name = "mnu_Line"
        Me.mnu_Line.Size = New System.Drawing.Size(210, 6)
        '
        'mnu_Gil_Run
        '
        Me.mnu_Gil_Run.Name = "mnu_Gil_Run"
        Me.mnu_Gil_Run.Size = New System.Drawing.Size(213, 22)
        Me.mnu_Gil_Run.Text = "길잡이 실행1"
        '
        'mnu_Opt
        '
        Me.mnu_Opt.Name = "mnu_Opt"
        Me.mnu_Opt.Size = New System.Drawing.Size(213, 22)
        Me.mnu_Opt.Text = "업데이트 옵션1"
        '
        'mnu_AlarmExcl
        '
        Me.mnu_AlarmExcl.Name = "mnu_AlarmExcl"
        Me.mnu_AlarmExcl.Size = New System.Drawing.Size(213, 22)
        Me.mnu_AlarmExcl.Text = "업데이트 알림 제외 목록1"
        '
        'mnu_Line1
        '
        Me.mnu_Line1.Name = "mnu_Line1"
        Me.mnu_Line1.Size = New System.Drawing.Size(210, 6)
        '
        'mnu_down_pause
        '
        Me.mnu_down_pause.Name = "mnu_down_pause"
        Me.mnu_down_pause.Size = New System.Drawing.Size(213, 22)
        Me.mnu_down_pause.Text = "다운로드 중지1"
        '
        'mnu_down_cancel
        '
        Me.mnu_down_cancel.Name = "mnu_down_cancel"
        Me.mnu_down_cancel.Size = New System.Drawing.Size(213, 22)
        Me.mnu_down_cancel.Text = "다운로드 취소1"
        '
        'mnu_Line2
        '
        Me.mnu_Line2.Name = "mnu_Line2"
        Me.mnu_Line2.Size = New System.Drawing.Size(210, 6)
        '
        'mnu_Exit
        '
        Me.mnu_Exit.Name = "mnu_Exit"
        Me.mnu_Exit.Size = New System.Drawing.Size(213, 22)
        Me.mnu_Exit.Text = "종료1"
        '
        'NotifyIcon
        '
        Me.NotifyIcon.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NotifyIcon.Icon = CType(resources.GetObject("NotifyIcon.Icon"), System.Drawing.Icon)
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(23, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 12)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Please Wait"
        '
        'tmrTimeCheck
        '
        Me.tmrTimeCheck.Interval = 86400000
        '
        'Timer3
        '
        Me.Timer3.Interval = 1000
        '
        'Timer4
        '
        Me.Timer4.Enabled = True
        Me.Timer4.Interval = 4000
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(199, 84)
        Me.Controls.Add(Me.List1)
        Me.Controls.Add(Me.Text2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.picTemp)
        Me.Controls.Add(Me.Text1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(-400, 49)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "SELSALIO  Intelligent  Update."
        CType(Me.picTemp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents mnu_Prg_Info As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu_Line As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnu_Gil_Run As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu_Opt As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu_Line1 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents mnu_Exit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents NotifyIcon As System.Windows.Forms.NotifyIcon
    Public WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents mnu_AlarmExcl As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Public WithEvents mnu_down_pause As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu_down_cancel As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnu_Line2 As System.Windows.Forms.ToolStripSeparator
    Public WithEvents Timer4 As System.Windows.Forms.Timer
    Public WithEvents tmrTimeCheck As System.Windows.Forms.Timer
#End Region 
End Class
