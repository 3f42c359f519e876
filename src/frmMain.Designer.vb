<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.IconMenu = New System.Windows.Forms.ContextMenu
        Me.MenuOpen = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuExit = New System.Windows.Forms.MenuItem
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.butRun = New System.Windows.Forms.Button
        Me.butStop = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.butTest0 = New System.Windows.Forms.Button
        Me.TunerList0 = New System.Windows.Forms.ListBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.butTest1 = New System.Windows.Forms.Button
        Me.chkUse2 = New System.Windows.Forms.CheckBox
        Me.TunerList1 = New System.Windows.Forms.ListBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.checkMon = New System.Windows.Forms.CheckBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.lblT1C = New System.Windows.Forms.Label
        Me.lblT0C = New System.Windows.Forms.Label
        Me.chkNew = New System.Windows.Forms.CheckBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.butAuto = New System.Windows.Forms.Button
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.chkAuto = New System.Windows.Forms.CheckBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.lblVer = New System.Windows.Forms.Label
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'IconMenu
        '
        Me.IconMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuOpen, Me.MenuItem2, Me.MenuExit, Me.MenuItem1})
        '
        'MenuOpen
        '
        Me.MenuOpen.Index = 1
        Me.MenuOpen.Text = "Open"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 2
        Me.MenuItem2.Text = "-"
        '
        'MenuExit
        '
        Me.MenuExit.Index = 3
        Me.MenuExit.Text = "Exit"
        '
        'butRun
        '
        Me.butRun.Location = New System.Drawing.Point(2, 15)
        Me.butRun.Name = "butRun"
        Me.butRun.Size = New System.Drawing.Size(59, 18)
        Me.butRun.TabIndex = 5
        Me.butRun.Text = "Run"
        '
        'butStop
        '
        Me.butStop.Enabled = False
        Me.butStop.Location = New System.Drawing.Point(67, 15)
        Me.butStop.Name = "butStop"
        Me.butStop.Size = New System.Drawing.Size(58, 18)
        Me.butStop.TabIndex = 6
        Me.butStop.Text = "Stop"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.butTest0)
        Me.GroupBox1.Controls.Add(Me.TunerList0)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 13)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(130, 125)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Tuner 1 COM Port:"
        '
        'butTest0
        '
        Me.butTest0.Location = New System.Drawing.Point(6, 104)
        Me.butTest0.Name = "butTest0"
        Me.butTest0.Size = New System.Drawing.Size(112, 15)
        Me.butTest0.TabIndex = 2
        Me.butTest0.Text = "Test"
        Me.ToolTip1.SetToolTip(Me.butTest0, "Goes to channel 123")
        '
        'TunerList0
        '
        Me.TunerList0.FormattingEnabled = True
        Me.TunerList0.Location = New System.Drawing.Point(6, 15)
        Me.TunerList0.Name = "TunerList0"
        Me.TunerList0.Size = New System.Drawing.Size(112, 82)
        Me.TunerList0.TabIndex = 1
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.butTest1)
        Me.GroupBox2.Controls.Add(Me.chkUse2)
        Me.GroupBox2.Controls.Add(Me.TunerList1)
        Me.GroupBox2.Location = New System.Drawing.Point(148, 13)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(132, 139)
        Me.GroupBox2.TabIndex = 9
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Tuner 2 COM Port:"
        '
        'butTest1
        '
        Me.butTest1.Location = New System.Drawing.Point(6, 115)
        Me.butTest1.Name = "butTest1"
        Me.butTest1.Size = New System.Drawing.Size(119, 18)
        Me.butTest1.TabIndex = 10
        Me.butTest1.Text = "Test"
        Me.ToolTip1.SetToolTip(Me.butTest1, "Goes to channel 123")
        '
        'chkUse2
        '
        Me.chkUse2.AutoSize = True
        Me.chkUse2.Checked = True
        Me.chkUse2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkUse2.Enabled = False
        Me.chkUse2.Location = New System.Drawing.Point(7, 100)
        Me.chkUse2.Name = "chkUse2"
        Me.chkUse2.Size = New System.Drawing.Size(66, 17)
        Me.chkUse2.TabIndex = 9
        Me.chkUse2.Text = "enabled?"
        Me.ToolTip1.SetToolTip(Me.chkUse2, "Uncheck if you have only one tuner")
        '
        'TunerList1
        '
        Me.TunerList1.FormattingEnabled = True
        Me.TunerList1.Location = New System.Drawing.Point(6, 15)
        Me.TunerList1.Name = "TunerList1"
        Me.TunerList1.Size = New System.Drawing.Size(120, 82)
        Me.TunerList1.TabIndex = 3
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.checkMon)
        Me.GroupBox3.Controls.Add(Me.butStop)
        Me.GroupBox3.Controls.Add(Me.butRun)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 158)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(130, 55)
        Me.GroupBox3.TabIndex = 10
        Me.GroupBox3.TabStop = False
        '
        'checkMon
        '
        Me.checkMon.AutoSize = True
        Me.checkMon.Location = New System.Drawing.Point(2, 37)
        Me.checkMon.Name = "checkMon"
        Me.checkMon.Size = New System.Drawing.Size(87, 17)
        Me.checkMon.TabIndex = 8
        Me.checkMon.Text = "Monitor Only?"
        Me.ToolTip1.SetToolTip(Me.checkMon, "In ""Monitor Only"" mode the software dispalys a Msgbox rather than sendign a seria" & _
                "l command to the reciever (DEBUG purposes)")
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.lblT1C)
        Me.GroupBox4.Controls.Add(Me.lblT0C)
        Me.GroupBox4.Enabled = False
        Me.GroupBox4.Location = New System.Drawing.Point(147, 158)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(132, 54)
        Me.GroupBox4.TabIndex = 11
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Tuners@"
        '
        'lblT1C
        '
        Me.lblT1C.AutoSize = True
        Me.lblT1C.Location = New System.Drawing.Point(7, 38)
        Me.lblT1C.Name = "lblT1C"
        Me.lblT1C.Size = New System.Drawing.Size(43, 13)
        Me.lblT1C.TabIndex = 1
        Me.lblT1C.Text = "Tuner 2:"
        '
        'lblT0C
        '
        Me.lblT0C.AutoSize = True
        Me.lblT0C.Location = New System.Drawing.Point(7, 16)
        Me.lblT0C.Name = "lblT0C"
        Me.lblT0C.Size = New System.Drawing.Size(43, 13)
        Me.lblT0C.TabIndex = 0
        Me.lblT0C.Text = "Tuner 1:"
        '
        'chkNew
        '
        Me.chkNew.AutoSize = True
        Me.chkNew.Checked = True
        Me.chkNew.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkNew.Location = New System.Drawing.Point(14, 246)
        Me.chkNew.Name = "chkNew"
        Me.chkNew.Size = New System.Drawing.Size(119, 17)
        Me.chkNew.TabIndex = 12
        Me.chkNew.Text = "New Command Set?"
        Me.ToolTip1.SetToolTip(Me.chkNew, "If you have a receiver that is more than three years old, be sure to uncheck ""Ne" & _
                "w Command Set""" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "I have tested ONLY new command set")
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = True
        '
        'butAuto
        '
        Me.butAuto.Location = New System.Drawing.Point(12, 145)
        Me.butAuto.Name = "butAuto"
        Me.butAuto.Size = New System.Drawing.Size(130, 16)
        Me.butAuto.TabIndex = 3
        Me.butAuto.Text = "Auto-set"
        Me.ToolTip1.SetToolTip(Me.butAuto, resources.GetString("butAuto.ToolTip"))
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(12, 269)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox1.Size = New System.Drawing.Size(267, 63)
        Me.TextBox1.TabIndex = 14
        Me.ToolTip1.SetToolTip(Me.TextBox1, "Debug output")
        '
        'chkAuto
        '
        Me.chkAuto.AutoSize = True
        Me.chkAuto.Location = New System.Drawing.Point(14, 223)
        Me.chkAuto.Name = "chkAuto"
        Me.chkAuto.Size = New System.Drawing.Size(104, 17)
        Me.chkAuto.TabIndex = 16
        Me.chkAuto.Text = "Autorun on boot?"
        Me.ToolTip1.SetToolTip(Me.chkAuto, "When program is run using /h argument, it will run (recomended for full time use)")
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(207, 297)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(73, 35)
        Me.Button1.TabIndex = 13
        Me.Button1.Text = "Debug"
        Me.Button1.Visible = False
        '
        'lblVer
        '
        Me.lblVer.AutoSize = True
        Me.lblVer.Location = New System.Drawing.Point(5, 335)
        Me.lblVer.Name = "lblVer"
        Me.lblVer.Size = New System.Drawing.Size(29, 13)
        Me.lblVer.TabIndex = 15
        Me.lblVer.Text = "lblVer"
        '
        'Timer2
        '
        Me.Timer2.Interval = 3000
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 3
        Me.MenuItem1.Text = "About"
        Me.MenuItem1.Visible = False
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(292, 353)
        Me.Controls.Add(Me.chkAuto)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.lblVer)
        Me.Controls.Add(Me.butAuto)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.chkNew)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.Text = "DirecTV Serial Controller by dordato"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkNew As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents butAuto As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents lblVer As System.Windows.Forms.Label
    Friend WithEvents checkMon As System.Windows.Forms.CheckBox
    Friend WithEvents chkAuto As System.Windows.Forms.CheckBox
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents IconMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuOpen As System.Windows.Forms.MenuItem
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents butRun As System.Windows.Forms.Button
    Friend WithEvents butStop As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TunerList0 As System.Windows.Forms.ListBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents TunerList1 As System.Windows.Forms.ListBox
    Friend WithEvents chkUse2 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents lblT1C As System.Windows.Forms.Label
    Friend WithEvents lblT0C As System.Windows.Forms.Label
    Friend WithEvents butTest0 As System.Windows.Forms.Button
    Friend WithEvents butTest1 As System.Windows.Forms.Button
    Friend WithEvents MenuExit As System.Windows.Forms.MenuItem
End Class
