<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProgress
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me._Message = New System.Windows.Forms.Label
        Me._ProgressBar = New System.Windows.Forms.ProgressBar
        Me.SuspendLayout()
        '
        '_Message
        '
        Me._Message.AutoSize = True
        Me._Message.Location = New System.Drawing.Point(12, 9)
        Me._Message.Name = "_Message"
        Me._Message.Size = New System.Drawing.Size(176, 13)
        Me._Message.TabIndex = 0
        Me._Message.Text = "Updating RumShot Preview Mask..."
        '
        '_ProgressBar
        '
        Me._ProgressBar.Location = New System.Drawing.Point(12, 34)
        Me._ProgressBar.Name = "_ProgressBar"
        Me._ProgressBar.Size = New System.Drawing.Size(268, 23)
        Me._ProgressBar.TabIndex = 1
        '
        'frmProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 66)
        Me.Controls.Add(Me._ProgressBar)
        Me.Controls.Add(Me._Message)
        Me.Name = "frmProgress"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "RumShot"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents _Message As System.Windows.Forms.Label
    Friend WithEvents _ProgressBar As System.Windows.Forms.ProgressBar
End Class
