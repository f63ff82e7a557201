Partial Public Class MessageBox
    Inherits Carbon.DialogBase

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents cmdYes As System.Windows.Forms.Button
    Friend WithEvents cmdNo As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button

    Public WithEvents lblMessage As Label
    Friend WithEvents txtMore As System.Windows.Forms.TextBox
    Friend WithEvents cmdMore As System.Windows.Forms.Button
    Friend WithEvents Link As System.Windows.Forms.LinkLabel

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdYes = New System.Windows.Forms.Button
        Me.cmdNo = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.cmdOK = New System.Windows.Forms.Button
        Me.lblMessage = New Carbon.Label
        Me.txtMore = New System.Windows.Forms.TextBox
        Me.cmdMore = New System.Windows.Forms.Button
        Me.Link = New System.Windows.Forms.LinkLabel
        Me.SuspendLayout()
        '
        'cmdYes
        '
        Me.cmdYes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdYes.Location = New System.Drawing.Point(208, 256)
        Me.cmdYes.Name = "cmdYes"
        Me.cmdYes.Size = New System.Drawing.Size(75, 23)
        Me.cmdYes.TabIndex = 0
        Me.cmdYes.Text = "&Yes"
        '
        'cmdNo
        '
        Me.cmdNo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdNo.Location = New System.Drawing.Point(280, 256)
        Me.cmdNo.Name = "cmdNo"
        Me.cmdNo.Size = New System.Drawing.Size(64, 24)
        Me.cmdNo.TabIndex = 1
        Me.cmdNo.Text = "&No"
        '
        'cmdCancel
        '
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdCancel.Location = New System.Drawing.Point(352, 256)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 2
        Me.cmdCancel.Text = "&Cancel"
        '
        'cmdOK
        '
        Me.cmdOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdOK.Location = New System.Drawing.Point(280, 256)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "&OK"
        '
        'lblMessage
        '
        Me.lblMessage.BackColor = System.Drawing.Color.Transparent
        Me.lblMessage.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblMessage.Location = New System.Drawing.Point(16, 40)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(38, 16)
        Me.lblMessage.TabIndex = 5
        Me.lblMessage.Text = "Label1"
        '
        'txtMore
        '
        Me.txtMore.BackColor = System.Drawing.Color.White
        Me.txtMore.ForeColor = System.Drawing.Color.Gray
        Me.txtMore.Location = New System.Drawing.Point(0, 0)
        Me.txtMore.Multiline = True
        Me.txtMore.Name = "txtMore"
        Me.txtMore.ReadOnly = True
        Me.txtMore.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtMore.Size = New System.Drawing.Size(392, 168)
        Me.txtMore.TabIndex = 6
        Me.txtMore.Text = "TextBox1"
        Me.txtMore.Visible = False
        '
        'cmdMore
        '
        Me.cmdMore.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdMore.Location = New System.Drawing.Point(16, 216)
        Me.cmdMore.Name = "cmdMore"
        Me.cmdMore.Size = New System.Drawing.Size(104, 24)
        Me.cmdMore.TabIndex = 7
        Me.cmdMore.Text = "&More Information"
        Me.cmdMore.Visible = False
        '
        'Link
        '
        Me.Link.AutoSize = True
        Me.Link.BackColor = System.Drawing.Color.White
        Me.Link.Location = New System.Drawing.Point(16, 56)
        Me.Link.Name = "Link"
        Me.Link.Size = New System.Drawing.Size(59, 13)
        Me.Link.TabIndex = 10
        Me.Link.TabStop = True
        Me.Link.Text = "LinkLabel1"
        Me.Link.Visible = False
        '
        'MessageBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(424, 286)
        Me.Controls.Add(Me.Link)
        Me.Controls.Add(Me.txtMore)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.cmdMore)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdNo)
        Me.Controls.Add(Me.cmdYes)
        Me.KeyPreview = True
        Me.Name = "MessageBox"
        Me.Text = "frmWindow"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
