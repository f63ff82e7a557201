<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPop
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        If disposing AndAlso _MoveTimer IsNot Nothing Then
            _MoveTimer.Dispose()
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPop))
        Me._ButtonPop = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        '_ButtonPop
        '
        Me._ButtonPop.Cursor = System.Windows.Forms.Cursors.Arrow
        Me._ButtonPop.Image = CType(resources.GetObject("_ButtonPop.Image"), System.Drawing.Image)
        Me._ButtonPop.Location = New System.Drawing.Point(310, 5)
        Me._ButtonPop.Name = "_ButtonPop"
        Me._ButtonPop.Size = New System.Drawing.Size(32, 25)
        Me._ButtonPop.TabIndex = 11
        Me._ButtonPop.UseVisualStyleBackColor = True
        '
        'frmPop
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(346, 154)
        Me.Controls.Add(Me._ButtonPop)
        Me.Cursor = System.Windows.Forms.Cursors.SizeAll
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmPop"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Rumshot Popout Preview"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents _ButtonPop As System.Windows.Forms.Button

End Class
