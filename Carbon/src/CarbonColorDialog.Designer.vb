Partial Public Class CarbonColorDialog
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
    Friend WithEvents ColorBar As Carbon.ColorBar
    Friend WithEvents pnlActualColor As Carbon.ColorPanel
    Friend WithEvents pnlBaseColor As Carbon.ColorPanel
    Friend WithEvents cbColor As Carbon.ColorBar
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents SBar As Carbon.GradientTrackBar
    Friend WithEvents HTrack As Carbon.CarbonSlider
    Friend WithEvents LBar As Carbon.GradientTrackBar
    Friend WithEvents HBar As Carbon.ColorTrackBar
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents STrack As Carbon.CarbonSlider
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents SText As System.Windows.Forms.TextBox
    Friend WithEvents LText As System.Windows.Forms.TextBox
    Friend WithEvents LTrack As Carbon.CarbonSlider
    Friend WithEvents HText As System.Windows.Forms.TextBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents CarbonSlider1 As Carbon.CarbonSlider
    Friend WithEvents GradientTrackBar1 As Carbon.GradientTrackBar
    Friend WithEvents CarbonSlider2 As Carbon.CarbonSlider
    Friend WithEvents CarbonSlider3 As Carbon.CarbonSlider
    Friend WithEvents GradientTrackBar2 As Carbon.GradientTrackBar
    Friend WithEvents ColorTrackBar1 As Carbon.ColorTrackBar
    Friend WithEvents picSystemDialog As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtHTML As System.Windows.Forms.TextBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CarbonColorDialog))
        Me.cbColor = New Carbon.ColorBar(Me.components)
        Me.pnlActualColor = New Carbon.ColorPanel
        Me.pnlBaseColor = New Carbon.ColorPanel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.LText = New System.Windows.Forms.TextBox
        Me.SText = New System.Windows.Forms.TextBox
        Me.HText = New System.Windows.Forms.TextBox
        Me.LTrack = New Carbon.CarbonSlider(Me.components)
        Me.SBar = New Carbon.GradientTrackBar
        Me.STrack = New Carbon.CarbonSlider(Me.components)
        Me.HTrack = New Carbon.CarbonSlider(Me.components)
        Me.LBar = New Carbon.GradientTrackBar
        Me.HBar = New Carbon.ColorTrackBar
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me.CarbonSlider1 = New Carbon.CarbonSlider(Me.components)
        Me.GradientTrackBar1 = New Carbon.GradientTrackBar
        Me.CarbonSlider2 = New Carbon.CarbonSlider(Me.components)
        Me.CarbonSlider3 = New Carbon.CarbonSlider(Me.components)
        Me.GradientTrackBar2 = New Carbon.GradientTrackBar
        Me.ColorTrackBar1 = New Carbon.ColorTrackBar
        Me.picSystemDialog = New System.Windows.Forms.PictureBox
        Me.txtHTML = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        CType(Me.cbColor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        CType(Me.LTrack, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.STrack, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HTrack, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        CType(Me.CarbonSlider1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GradientTrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CarbonSlider2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CarbonSlider3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GradientTrackBar2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ColorTrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picSystemDialog, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cbColor
        '
        Me.cbColor.Image = CType(resources.GetObject("cbColor.Image"), System.Drawing.Image)
        Me.cbColor.Location = New System.Drawing.Point(8, 96)
        Me.cbColor.Name = "cbColor"
        Me.cbColor.Size = New System.Drawing.Size(232, 24)
        Me.cbColor.TabIndex = 0
        Me.cbColor.TabStop = False
        '
        'pnlActualColor
        '
        Me.pnlActualColor.BackColor = System.Drawing.Color.Red
        Me.pnlActualColor.Location = New System.Drawing.Point(211, 16)
        Me.pnlActualColor.Name = "pnlActualColor"
        Me.pnlActualColor.Size = New System.Drawing.Size(32, 32)
        Me.pnlActualColor.TabIndex = 3
        '
        'pnlBaseColor
        '
        Me.pnlBaseColor.BackColor = System.Drawing.Color.Red
        Me.pnlBaseColor.Location = New System.Drawing.Point(368, 24)
        Me.pnlBaseColor.Name = "pnlBaseColor"
        Me.pnlBaseColor.Size = New System.Drawing.Size(24, 24)
        Me.pnlBaseColor.TabIndex = 4
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.LText)
        Me.Panel1.Controls.Add(Me.SText)
        Me.Panel1.Controls.Add(Me.HText)
        Me.Panel1.Controls.Add(Me.LTrack)
        Me.Panel1.Controls.Add(Me.SBar)
        Me.Panel1.Controls.Add(Me.STrack)
        Me.Panel1.Controls.Add(Me.HTrack)
        Me.Panel1.Controls.Add(Me.LBar)
        Me.Panel1.Controls.Add(Me.HBar)
        Me.Panel1.Location = New System.Drawing.Point(8, 8)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(192, 80)
        Me.Panel1.TabIndex = 18
        '
        'Label9
        '
        Me.Label9.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(8, 56)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(8, 16)
        Me.Label9.TabIndex = 31
        Me.Label9.Text = "L"
        '
        'Label8
        '
        Me.Label8.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(8, 32)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(8, 16)
        Me.Label8.TabIndex = 30
        Me.Label8.Text = "S"
        '
        'Label1
        '
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(8, 16)
        Me.Label1.TabIndex = 29
        Me.Label1.Text = "H"
        '
        'Label4
        '
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(168, 56)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(16, 16)
        Me.Label4.TabIndex = 28
        Me.Label4.Text = " %"
        '
        'Label3
        '
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(168, 32)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(16, 16)
        Me.Label3.TabIndex = 27
        Me.Label3.Text = " %"
        '
        'Label2
        '
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(168, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(16, 16)
        Me.Label2.TabIndex = 26
        Me.Label2.Text = " °"
        '
        'LText
        '
        Me.LText.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LText.Location = New System.Drawing.Point(136, 56)
        Me.LText.MaxLength = 3
        Me.LText.Name = "LText"
        Me.LText.Size = New System.Drawing.Size(32, 18)
        Me.LText.TabIndex = 25
        Me.LText.Text = "100"
        '
        'SText
        '
        Me.SText.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SText.Location = New System.Drawing.Point(136, 32)
        Me.SText.MaxLength = 3
        Me.SText.Name = "SText"
        Me.SText.Size = New System.Drawing.Size(32, 18)
        Me.SText.TabIndex = 24
        Me.SText.Text = "100"
        '
        'HText
        '
        Me.HText.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HText.Location = New System.Drawing.Point(136, 8)
        Me.HText.MaxLength = 3
        Me.HText.Name = "HText"
        Me.HText.Size = New System.Drawing.Size(32, 18)
        Me.HText.TabIndex = 23
        Me.HText.Text = "255"
        '
        'LTrack
        '
        Me.LTrack.Location = New System.Drawing.Point(21, 64)
        Me.LTrack.Name = "LTrack"
        Me.LTrack.Size = New System.Drawing.Size(109, 9)
        Me.LTrack.TabIndex = 21
        Me.LTrack.TabStop = False
        Me.LTrack.Value = 0
        Me.LTrack.X = 4
        '
        'SBar
        '
        Me.SBar.Location = New System.Drawing.Point(24, 32)
        Me.SBar.Name = "SBar"
        Me.SBar.Size = New System.Drawing.Size(104, 8)
        Me.SBar.TabIndex = 22
        Me.SBar.TabStop = False
        '
        'STrack
        '
        Me.STrack.Location = New System.Drawing.Point(21, 40)
        Me.STrack.Name = "STrack"
        Me.STrack.Size = New System.Drawing.Size(109, 9)
        Me.STrack.TabIndex = 19
        Me.STrack.TabStop = False
        Me.STrack.Value = 0
        Me.STrack.X = 4
        '
        'HTrack
        '
        Me.HTrack.Location = New System.Drawing.Point(21, 16)
        Me.HTrack.Name = "HTrack"
        Me.HTrack.Size = New System.Drawing.Size(109, 9)
        Me.HTrack.TabIndex = 17
        Me.HTrack.TabStop = False
        Me.HTrack.Value = 0
        Me.HTrack.X = 4
        '
        'LBar
        '
        Me.LBar.Location = New System.Drawing.Point(24, 56)
        Me.LBar.Name = "LBar"
        Me.LBar.Size = New System.Drawing.Size(104, 8)
        Me.LBar.TabIndex = 20
        Me.LBar.TabStop = False
        '
        'HBar
        '
        Me.HBar.Location = New System.Drawing.Point(24, 8)
        Me.HBar.Name = "HBar"
        Me.HBar.Size = New System.Drawing.Size(104, 8)
        Me.HBar.TabIndex = 18
        Me.HBar.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.Label6)
        Me.Panel2.Controls.Add(Me.Label7)
        Me.Panel2.Controls.Add(Me.TextBox1)
        Me.Panel2.Controls.Add(Me.TextBox2)
        Me.Panel2.Controls.Add(Me.TextBox3)
        Me.Panel2.Controls.Add(Me.CarbonSlider1)
        Me.Panel2.Controls.Add(Me.GradientTrackBar1)
        Me.Panel2.Controls.Add(Me.CarbonSlider2)
        Me.Panel2.Controls.Add(Me.CarbonSlider3)
        Me.Panel2.Controls.Add(Me.GradientTrackBar2)
        Me.Panel2.Controls.Add(Me.ColorTrackBar1)
        Me.Panel2.Location = New System.Drawing.Point(296, 232)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(176, 80)
        Me.Panel2.TabIndex = 19
        '
        'Label5
        '
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(152, 56)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(24, 16)
        Me.Label5.TabIndex = 28
        Me.Label5.Text = " %"
        '
        'Label6
        '
        Me.Label6.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(152, 32)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(16, 16)
        Me.Label6.TabIndex = 27
        Me.Label6.Text = " %"
        '
        'Label7
        '
        Me.Label7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(152, 8)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(16, 16)
        Me.Label7.TabIndex = 26
        Me.Label7.Text = " °"
        '
        'TextBox1
        '
        Me.TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.Location = New System.Drawing.Point(120, 56)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(32, 18)
        Me.TextBox1.TabIndex = 25
        Me.TextBox1.Text = "100"
        '
        'TextBox2
        '
        Me.TextBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox2.Location = New System.Drawing.Point(120, 32)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(32, 18)
        Me.TextBox2.TabIndex = 24
        Me.TextBox2.Text = "100"
        '
        'TextBox3
        '
        Me.TextBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox3.Location = New System.Drawing.Point(120, 8)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(32, 18)
        Me.TextBox3.TabIndex = 23
        Me.TextBox3.Text = "255"
        '
        'CarbonSlider1
        '
        Me.CarbonSlider1.Location = New System.Drawing.Point(5, 64)
        Me.CarbonSlider1.Name = "CarbonSlider1"
        Me.CarbonSlider1.Size = New System.Drawing.Size(109, 9)
        Me.CarbonSlider1.TabIndex = 21
        Me.CarbonSlider1.TabStop = False
        Me.CarbonSlider1.Value = 0
        Me.CarbonSlider1.X = 4
        '
        'GradientTrackBar1
        '
        Me.GradientTrackBar1.Location = New System.Drawing.Point(8, 56)
        Me.GradientTrackBar1.Name = "GradientTrackBar1"
        Me.GradientTrackBar1.Size = New System.Drawing.Size(104, 8)
        Me.GradientTrackBar1.TabIndex = 22
        Me.GradientTrackBar1.TabStop = False
        '
        'CarbonSlider2
        '
        Me.CarbonSlider2.Location = New System.Drawing.Point(5, 40)
        Me.CarbonSlider2.Name = "CarbonSlider2"
        Me.CarbonSlider2.Size = New System.Drawing.Size(109, 9)
        Me.CarbonSlider2.TabIndex = 19
        Me.CarbonSlider2.TabStop = False
        Me.CarbonSlider2.Value = 0
        Me.CarbonSlider2.X = 4
        '
        'CarbonSlider3
        '
        Me.CarbonSlider3.Location = New System.Drawing.Point(5, 16)
        Me.CarbonSlider3.Name = "CarbonSlider3"
        Me.CarbonSlider3.Size = New System.Drawing.Size(109, 9)
        Me.CarbonSlider3.TabIndex = 17
        Me.CarbonSlider3.TabStop = False
        Me.CarbonSlider3.Value = 0
        Me.CarbonSlider3.X = 4
        '
        'GradientTrackBar2
        '
        Me.GradientTrackBar2.Location = New System.Drawing.Point(8, 32)
        Me.GradientTrackBar2.Name = "GradientTrackBar2"
        Me.GradientTrackBar2.Size = New System.Drawing.Size(104, 8)
        Me.GradientTrackBar2.TabIndex = 20
        Me.GradientTrackBar2.TabStop = False
        '
        'ColorTrackBar1
        '
        Me.ColorTrackBar1.Location = New System.Drawing.Point(8, 8)
        Me.ColorTrackBar1.Name = "ColorTrackBar1"
        Me.ColorTrackBar1.Size = New System.Drawing.Size(104, 8)
        Me.ColorTrackBar1.TabIndex = 18
        Me.ColorTrackBar1.TabStop = False
        '
        'picSystemDialog
        '
        Me.picSystemDialog.Location = New System.Drawing.Point(214, 96)
        Me.picSystemDialog.Name = "picSystemDialog"
        Me.picSystemDialog.Size = New System.Drawing.Size(20, 20)
        Me.picSystemDialog.TabIndex = 20
        Me.picSystemDialog.TabStop = False
        '
        'txtHTML
        '
        Me.txtHTML.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtHTML.Location = New System.Drawing.Point(200, 70)
        Me.txtHTML.Name = "txtHTML"
        Me.txtHTML.Size = New System.Drawing.Size(54, 18)
        Me.txtHTML.TabIndex = 21
        Me.txtHTML.Text = "#FFFFFF"
        '
        'Label10
        '
        Me.Label10.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(200, 56)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(54, 16)
        Me.Label10.TabIndex = 32
        Me.Label10.Text = "HTML"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.Location = New System.Drawing.Point(184, 124)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(64, 24)
        Me.cmdCancel.TabIndex = 34
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOk
        '
        Me.cmdOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOk.Location = New System.Drawing.Point(112, 124)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(64, 24)
        Me.cmdOk.TabIndex = 33
        Me.cmdOk.Text = "&OK"
        '
        'CarbonColorDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(258, 120)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.txtHTML)
        Me.Controls.Add(Me.picSystemDialog)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.pnlActualColor)
        Me.Controls.Add(Me.pnlBaseColor)
        Me.Controls.Add(Me.cbColor)
        Me.Controls.Add(Me.Label10)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CarbonColorDialog"
        Me.Text = "Select Color (ESC To Cancel)"
        CType(Me.cbColor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.LTrack, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.STrack, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HTrack, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.CarbonSlider1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GradientTrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CarbonSlider2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CarbonSlider3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GradientTrackBar2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ColorTrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picSystemDialog, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
