<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents _PanelPreview As RSPanel
    Friend WithEvents _ButtonTake As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents _LabelTheme As System.Windows.Forms.Label
    Friend WithEvents _ListTheme As RSList
    Friend WithEvents _ButtonPop As System.Windows.Forms.Button
    Friend WithEvents _ButtonSettings As System.Windows.Forms.Button
    Friend WithEvents _GroupSettings As System.Windows.Forms.GroupBox
    Friend WithEvents _CheckShowSolid As System.Windows.Forms.CheckBox
    Friend WithEvents _ButtonBgColor As Carbon.ColorButton
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents _ComboJPGQuality As System.Windows.Forms.ComboBox
    Friend WithEvents _TextJPGQuality As System.Windows.Forms.TextBox
    Friend WithEvents _ButtonAbout As System.Windows.Forms.Button
    Friend WithEvents _ToolTipProvider As System.Windows.Forms.ToolTip
    Friend WithEvents _CheckRealtime As System.Windows.Forms.CheckBox
    Friend WithEvents _CheckSaveDiff As System.Windows.Forms.CheckBox
    Friend WithEvents _GroupFtp As System.Windows.Forms.GroupBox
    Friend WithEvents _FtpUsername As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents _CheckFtp As System.Windows.Forms.CheckBox
    Friend WithEvents _FtpPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents _FtpPort As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents _FtpAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents _FtpTargetDir As System.Windows.Forms.TextBox
    Friend WithEvents _ButtonSave As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me._ButtonTake = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me._ButtonSave = New System.Windows.Forms.Button()
        Me._LabelTheme = New System.Windows.Forms.Label()
        Me._ButtonSettings = New System.Windows.Forms.Button()
        Me._GroupSettings = New System.Windows.Forms.GroupBox()
        Me._CheckFtp = New System.Windows.Forms.CheckBox()
        Me._CheckSaveDiff = New System.Windows.Forms.CheckBox()
        Me._CheckRealtime = New System.Windows.Forms.CheckBox()
        Me._TextJPGQuality = New System.Windows.Forms.TextBox()
        Me._ComboJPGQuality = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me._ButtonBgColor = New Carbon.ColorButton()
        Me._CheckShowSolid = New System.Windows.Forms.CheckBox()
        Me._ButtonAbout = New System.Windows.Forms.Button()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me._ToolTipProvider = New System.Windows.Forms.ToolTip(Me.components)
        Me._ButtonPop = New System.Windows.Forms.Button()
        Me._GroupFtp = New System.Windows.Forms.GroupBox()
        Me._FtpPort = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me._FtpAddress = New System.Windows.Forms.TextBox()
        Me._FtpPassword = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me._FtpUsername = New System.Windows.Forms.TextBox()
        Me._ListTheme = New RumShot.RSList()
        Me._PanelPreview = New RumShot.RSPanel()
        Me.Label7 = New System.Windows.Forms.Label()
        Me._FtpTargetDir = New System.Windows.Forms.TextBox()
        Me._GroupSettings.SuspendLayout()
        Me._GroupFtp.SuspendLayout()
        Me.SuspendLayout()
        '
        '_ButtonTake
        '
        Me._ButtonTake.AutoSize = True
        Me._ButtonTake.Location = New System.Drawing.Point(16, 119)
        Me._ButtonTake.Name = "_ButtonTake"
        Me._ButtonTake.Size = New System.Drawing.Size(99, 25)
        Me._ButtonTake.TabIndex = 2
        Me._ButtonTake.Text = "&Take Screenshot"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(133, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Theme Composite Preview"
        '
        '_ButtonSave
        '
        Me._ButtonSave.AutoSize = True
        Me._ButtonSave.Enabled = False
        Me._ButtonSave.Location = New System.Drawing.Point(121, 119)
        Me._ButtonSave.Name = "_ButtonSave"
        Me._ButtonSave.Size = New System.Drawing.Size(106, 25)
        Me._ButtonSave.TabIndex = 4
        Me._ButtonSave.Text = "&Save Screenshot"
        '
        '_LabelTheme
        '
        Me._LabelTheme.AutoSize = True
        Me._LabelTheme.Location = New System.Drawing.Point(496, 7)
        Me._LabelTheme.Name = "_LabelTheme"
        Me._LabelTheme.Size = New System.Drawing.Size(82, 13)
        Me._LabelTheme.TabIndex = 9
        Me._LabelTheme.Text = "Theme Selector"
        '
        '_ButtonSettings
        '
        Me._ButtonSettings.Image = CType(resources.GetObject("_ButtonSettings.Image"), System.Drawing.Image)
        Me._ButtonSettings.Location = New System.Drawing.Point(408, 119)
        Me._ButtonSettings.Name = "_ButtonSettings"
        Me._ButtonSettings.Size = New System.Drawing.Size(32, 25)
        Me._ButtonSettings.TabIndex = 11
        Me._ToolTipProvider.SetToolTip(Me._ButtonSettings, "Toggle Settings")
        Me._ButtonSettings.UseVisualStyleBackColor = True
        '
        '_GroupSettings
        '
        Me._GroupSettings.Controls.Add(Me._CheckFtp)
        Me._GroupSettings.Controls.Add(Me._CheckSaveDiff)
        Me._GroupSettings.Controls.Add(Me._CheckRealtime)
        Me._GroupSettings.Controls.Add(Me._TextJPGQuality)
        Me._GroupSettings.Controls.Add(Me._ComboJPGQuality)
        Me._GroupSettings.Controls.Add(Me.Label2)
        Me._GroupSettings.Controls.Add(Me._ButtonBgColor)
        Me._GroupSettings.Controls.Add(Me._CheckShowSolid)
        Me._GroupSettings.Location = New System.Drawing.Point(16, 155)
        Me._GroupSettings.Name = "_GroupSettings"
        Me._GroupSettings.Size = New System.Drawing.Size(468, 101)
        Me._GroupSettings.TabIndex = 13
        Me._GroupSettings.TabStop = False
        Me._GroupSettings.Text = "Configure Rumshot"
        '
        '_CheckFtp
        '
        Me._CheckFtp.AutoSize = True
        Me._CheckFtp.Location = New System.Drawing.Point(254, 77)
        Me._CheckFtp.Name = "_CheckFtp"
        Me._CheckFtp.Size = New System.Drawing.Size(208, 17)
        Me._CheckFtp.TabIndex = 9
        Me._CheckFtp.Text = "FTP Screenshot and Preview on Save"
        Me._CheckFtp.UseVisualStyleBackColor = True
        '
        '_CheckSaveDiff
        '
        Me._CheckSaveDiff.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me._CheckSaveDiff.Location = New System.Drawing.Point(254, 42)
        Me._CheckSaveDiff.Name = "_CheckSaveDiff"
        Me._CheckSaveDiff.Size = New System.Drawing.Size(208, 30)
        Me._CheckSaveDiff.TabIndex = 8
        Me._CheckSaveDiff.Text = "Save Screenshot and Preview as different formats."
        Me._CheckSaveDiff.UseVisualStyleBackColor = True
        '
        '_CheckRealtime
        '
        Me._CheckRealtime.AutoSize = True
        Me._CheckRealtime.Checked = True
        Me._CheckRealtime.CheckState = System.Windows.Forms.CheckState.Checked
        Me._CheckRealtime.Location = New System.Drawing.Point(6, 77)
        Me._CheckRealtime.Name = "_CheckRealtime"
        Me._CheckRealtime.Size = New System.Drawing.Size(164, 17)
        Me._CheckRealtime.TabIndex = 7
        Me._CheckRealtime.Text = "Update Preview in Real-Time"
        Me._CheckRealtime.UseVisualStyleBackColor = True
        '
        '_TextJPGQuality
        '
        Me._TextJPGQuality.Location = New System.Drawing.Point(326, 17)
        Me._TextJPGQuality.Name = "_TextJPGQuality"
        Me._TextJPGQuality.Size = New System.Drawing.Size(24, 20)
        Me._TextJPGQuality.TabIndex = 6
        '
        '_ComboJPGQuality
        '
        Me._ComboJPGQuality.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me._ComboJPGQuality.FormattingEnabled = True
        Me._ComboJPGQuality.Items.AddRange(New Object() {"Low", "Medium", "High", "Maximum"})
        Me._ComboJPGQuality.Location = New System.Drawing.Point(356, 17)
        Me._ComboJPGQuality.Name = "_ComboJPGQuality"
        Me._ComboJPGQuality.Size = New System.Drawing.Size(92, 21)
        Me._ComboJPGQuality.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(251, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(69, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "JPEG Quality"
        '
        '_ButtonBgColor
        '
        Me._ButtonBgColor.DialogColor = System.Drawing.Color.Black
        Me._ButtonBgColor.Enabled = False
        Me._ButtonBgColor.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me._ButtonBgColor.Location = New System.Drawing.Point(24, 42)
        Me._ButtonBgColor.Name = "_ButtonBgColor"
        Me._ButtonBgColor.Size = New System.Drawing.Size(121, 23)
        Me._ButtonBgColor.TabIndex = 2
        Me._ButtonBgColor.Text = "Background Color "
        Me._ButtonBgColor.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me._ButtonBgColor.UseVisualStyleBackColor = True
        '
        '_CheckShowSolid
        '
        Me._CheckShowSolid.AutoSize = True
        Me._CheckShowSolid.Location = New System.Drawing.Point(6, 19)
        Me._CheckShowSolid.Name = "_CheckShowSolid"
        Me._CheckShowSolid.Size = New System.Drawing.Size(181, 17)
        Me._CheckShowSolid.TabIndex = 1
        Me._CheckShowSolid.Text = "Show Solid Preview Background"
        Me._CheckShowSolid.UseVisualStyleBackColor = True
        '
        '_ButtonAbout
        '
        Me._ButtonAbout.Image = CType(resources.GetObject("_ButtonAbout.Image"), System.Drawing.Image)
        Me._ButtonAbout.Location = New System.Drawing.Point(446, 119)
        Me._ButtonAbout.Name = "_ButtonAbout"
        Me._ButtonAbout.Size = New System.Drawing.Size(32, 25)
        Me._ButtonAbout.TabIndex = 14
        Me._ToolTipProvider.SetToolTip(Me._ButtonAbout, "About Rumshot")
        Me._ButtonAbout.UseVisualStyleBackColor = True
        '
        '_ButtonPop
        '
        Me._ButtonPop.Image = CType(resources.GetObject("_ButtonPop.Image"), System.Drawing.Image)
        Me._ButtonPop.Location = New System.Drawing.Point(370, 119)
        Me._ButtonPop.Name = "_ButtonPop"
        Me._ButtonPop.Size = New System.Drawing.Size(32, 25)
        Me._ButtonPop.TabIndex = 10
        Me._ToolTipProvider.SetToolTip(Me._ButtonPop, "Pop Out Preivew")
        Me._ButtonPop.UseVisualStyleBackColor = True
        Me._ButtonPop.Visible = False
        '
        '_GroupFtp
        '
        Me._GroupFtp.Controls.Add(Me.Label7)
        Me._GroupFtp.Controls.Add(Me._FtpTargetDir)
        Me._GroupFtp.Controls.Add(Me._FtpPort)
        Me._GroupFtp.Controls.Add(Me.Label5)
        Me._GroupFtp.Controls.Add(Me.Label6)
        Me._GroupFtp.Controls.Add(Me._FtpAddress)
        Me._GroupFtp.Controls.Add(Me._FtpPassword)
        Me._GroupFtp.Controls.Add(Me.Label4)
        Me._GroupFtp.Controls.Add(Me.Label3)
        Me._GroupFtp.Controls.Add(Me._FtpUsername)
        Me._GroupFtp.Enabled = False
        Me._GroupFtp.Location = New System.Drawing.Point(16, 262)
        Me._GroupFtp.Name = "_GroupFtp"
        Me._GroupFtp.Size = New System.Drawing.Size(468, 99)
        Me._GroupFtp.TabIndex = 15
        Me._GroupFtp.TabStop = False
        Me._GroupFtp.Text = "FTP Configuration"
        '
        '_FtpPort
        '
        Me._FtpPort.Location = New System.Drawing.Point(421, 32)
        Me._FtpPort.Name = "_FtpPort"
        Me._FtpPort.Size = New System.Drawing.Size(36, 20)
        Me._FtpPort.TabIndex = 15
        Me._FtpPort.Text = "21"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(418, 16)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(26, 13)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "Port"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(212, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(45, 13)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "Address"
        '
        '_FtpAddress
        '
        Me._FtpAddress.Location = New System.Drawing.Point(213, 32)
        Me._FtpAddress.Name = "_FtpAddress"
        Me._FtpAddress.Size = New System.Drawing.Size(202, 20)
        Me._FtpAddress.TabIndex = 12
        '
        '_FtpPassword
        '
        Me._FtpPassword.Location = New System.Drawing.Point(109, 32)
        Me._FtpPassword.Name = "_FtpPassword"
        Me._FtpPassword.Size = New System.Drawing.Size(96, 20)
        Me._FtpPassword.TabIndex = 11
        Me._FtpPassword.UseSystemPasswordChar = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(106, 16)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Password"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Username"
        '
        '_FtpUsername
        '
        Me._FtpUsername.Location = New System.Drawing.Point(7, 32)
        Me._FtpUsername.Name = "_FtpUsername"
        Me._FtpUsername.Size = New System.Drawing.Size(96, 20)
        Me._FtpUsername.TabIndex = 7
        '
        '_ListTheme
        '
        Me._ListTheme.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me._ListTheme.ForeColor = System.Drawing.SystemColors.ControlDark
        Me._ListTheme.FormattingEnabled = True
        Me._ListTheme.Location = New System.Drawing.Point(490, 23)
        Me._ListTheme.Name = "_ListTheme"
        Me._ListTheme.Size = New System.Drawing.Size(260, 121)
        Me._ListTheme.TabIndex = 8
        '
        '_PanelPreview
        '
        Me._PanelPreview.Location = New System.Drawing.Point(12, 23)
        Me._PanelPreview.Name = "_PanelPreview"
        Me._PanelPreview.Size = New System.Drawing.Size(472, 48)
        Me._PanelPreview.TabIndex = 1
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(212, 57)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(83, 13)
        Me.Label7.TabIndex = 17
        Me.Label7.Text = "Target Directory"
        '
        '_FtpTargetDir
        '
        Me._FtpTargetDir.Location = New System.Drawing.Point(213, 73)
        Me._FtpTargetDir.Name = "_FtpTargetDir"
        Me._FtpTargetDir.Size = New System.Drawing.Size(244, 20)
        Me._FtpTargetDir.TabIndex = 16
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(759, 371)
        Me.Controls.Add(Me._GroupFtp)
        Me.Controls.Add(Me._ButtonPop)
        Me.Controls.Add(Me._ButtonAbout)
        Me.Controls.Add(Me._GroupSettings)
        Me.Controls.Add(Me._ButtonSettings)
        Me.Controls.Add(Me._LabelTheme)
        Me.Controls.Add(Me._ListTheme)
        Me.Controls.Add(Me._ButtonSave)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me._ButtonTake)
        Me.Controls.Add(Me._PanelPreview)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmMain"
        Me.Tag = "184"
        Me.Text = "RumShot"
        Me._GroupSettings.ResumeLayout(False)
        Me._GroupSettings.PerformLayout()
        Me._GroupFtp.ResumeLayout(False)
        Me._GroupFtp.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
