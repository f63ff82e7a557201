' Shows a custom-painted message dialog with a choice of OK, OK/Cancel, Yes/No or Yes/No/Cancel
' buttons and optional detail text that expands on demand. The constructor stores the texts and
' calls InitDialog, which sizes the label and the form from the measured message. EngineError and
' UpdateNotice replace the message and title after construction, rerun InitDialog, and show a link
' whose target is chosen from _UpdateNotice, _Beta and _Engine. LinkClicked and the Ctrl+C handler
' choose that target with the same rules. OnResize re-anchors the buttons and re-measures the
' label whenever the form size changes.
Imports System.ComponentModel
Imports System.Text

Partial Public Class MessageBox
    Inherits Carbon.DialogBase

    ''' <summary>
    ''' Detail text shown in txtMore; the More button appears only when it has non-blank content.
    ''' </summary>
    Private _More As String
    Private _Message As String
    Private _Title As String
    ''' <summary>
    ''' Download target used only when both _UpdateNotice and _Beta are set.
    ''' </summary>
    Private _BetaURL As String
    ''' <summary>
    ''' Script engine name from EngineError, matched case-insensitively to pick the link caption and
    ''' target.
    ''' </summary>
    Private _Engine As String
    Private _UpdateNotice As Boolean
    Private _Beta As Boolean
    ''' <summary>
    ''' Form size with the details collapsed, used as MinimumSize when collapsing so the user cannot
    ''' shrink below the message.
    ''' </summary>
    Private _MinimizeNoMoreSize As Size
    ''' <summary>
    ''' Expanded size, with its width taken from the collapsed size so that expanding does not raise
    ''' the minimum width.
    ''' </summary>
    Private _MinimizeMoreSize As Size

    ''' <summary>
    ''' The fields must be set before InitDialog, because it reads _Message, _Title and _More to lay
    ''' the form out.
    ''' </summary>
    Public Sub New(ByVal Style As MessageStyle, ByVal Message As String, ByVal Title As String, ByVal More As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me._MessageStyle = Style
        Me._More = More
        Me._Message = Message
        Me._Title = Title

        Call InitDialog()

        AddHandler Link.LinkClicked, AddressOf Me.LinkClicked

        ' Hides the unused buttons and moves the remaining ones into the freed right-hand slots.
        ' Only the Ok and OkCancel styles make Enter trigger OK. OnResize later places the buttons
        ' again by its own rules.
        Select Case Style
            Case MessageStyle.Ok
                cmdYes.Visible = False
                cmdNo.Visible = False
                cmdCancel.Visible = False
                cmdOK.Left = cmdCancel.Left

                Me.AcceptButton = cmdOK

            Case MessageStyle.OkCancel
                cmdYes.Visible = False
                cmdNo.Visible = False

                Me.AcceptButton = cmdOK
                Me.CancelButton = cmdCancel

            Case MessageStyle.YesNo
                cmdOK.Visible = False
                cmdCancel.Visible = False
                cmdYes.Left = cmdOK.Left
                cmdNo.Left = cmdCancel.Left

            Case MessageStyle.YesNoCancel
                cmdOK.Visible = False

                Me.CancelButton = cmdCancel
        End Select
    End Sub
    ''' <summary>
    ''' Label and form sizes come from the measured message, so call this again after changing
    ''' _Message, _Title or _More.
    ''' </summary>
    Public Sub InitDialog()
        Dim g As Graphics
        Dim bufText As New StringBuilder
        Dim sz As SizeF

        ' The two trailing line breaks leave blank space under the text, where EngineError and
        ' UpdateNotice place the link.
        bufText.Append(_Message)
        bufText.Append(ControlChars.CrLf)
        bufText.Append(ControlChars.CrLf)

        lblMessage.Text = bufText.ToString

        g = lblMessage.CreateGraphics()
        ' Wraps the text at the client width minus 32, a 16-pixel margin on each side, matching
        ' txtMore.Left.
        sz = g.MeasureString(lblMessage.Text, lblMessage.Font, Me.ClientSize.Width - 32)
        g.Dispose()
        g = Nothing
        bufText = Nothing

        lblMessage.Width = CInt(sz.Width)
        lblMessage.Height = CInt(sz.Height)

        Me.Text = _Title
        ' Clears the minimum size first so the form can shrink to the new height, then locks the
        ' result in as the new minimum.
        Me.MinimumSize = Size.Empty
        ' Height is the label plus a fixed 120 for header, panel and buttons, so a 52-pixel label
        ' gives 172. With detail text present, adding a 23-pixel More button gives 200.
        Me.Height = 20 + lblMessage.Height + 100

        txtMore.Top = lblMessage.Top + lblMessage.Height + 10
        txtMore.Left = 16

        If (_More IsNot Nothing) AndAlso (_More.Trim.Length > 0) Then
            txtMore.Text = _More
            cmdMore.Visible = True
            cmdMore.BringToFront()
            cmdMore.Top = lblMessage.Top + lblMessage.Height + 10
            Me.Height += cmdMore.Height + 5
        End If

        _MinimizeNoMoreSize = Me.Size
        Me.MinimumSize = _MinimizeNoMoreSize
    End Sub
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Me.PaintBackground(e.Graphics, Nothing, Nothing)
        Me.PaintHeader(e.Graphics)
        ' The panel starts below the 32-pixel header and leaves 67 pixels at the bottom for the
        ' buttons. A client height of 200 gives a panel 133 pixels high.
        Me.PaintPanel(e.Graphics, 10, 32, Me.ClientSize.Width - 20, Me.ClientSize.Height - 22 - 20 - 25)

        Dim bText As SolidBrush = New SolidBrush(Color.White)
        Dim fText As Font = New Font("Tahoma", 8, FontStyle.Bold)

        e.Graphics.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
        e.Graphics.TextContrast = 0

        e.Graphics.DrawString(_Title, fText, bText, 8, 4)

        bText.Dispose()
        bText = Nothing

        fText.Dispose()
        fText = Nothing

        ' The hint is drawn twice: first in the control colour one pixel right and down, then in
        ' grey text colour. This gives an engraved look.
        bText = New SolidBrush(SystemColors.Control)
        e.Graphics.DrawString("Control + C to Copy Dialog Text", Me.Font, bText, 17, cmdOK.Top + 5 + 1)
        bText.Dispose()

        bText = New SolidBrush(SystemColors.GrayText)
        e.Graphics.DrawString("Control + C to Copy Dialog Text", Me.Font, bText, 16, cmdOK.Top + 5)
        bText.Dispose()
        bText = Nothing
    End Sub


    Private Sub MessageBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Alt+F4 is marked handled. Escape closes the form without setting DialogResult here.
        If e.KeyData = (Keys.F4 Or Keys.Alt) Then
            e.Handled = True
        ElseIf (e.KeyData = (Keys.C Or Keys.Control)) Then
            ' Copies title, message, details and any link caption with its target, separated by
            ' blank lines. The target uses the same rules as LinkClicked.
            Dim sb As New StringBuilder

            sb.Append(_Title)
            sb.Append(ControlChars.CrLf)
            sb.Append(ControlChars.CrLf)

            sb.Append(_Message)
            sb.Append(ControlChars.CrLf)
            sb.Append(ControlChars.CrLf)

            sb.Append(_More)

            If (Link.Visible) Then
                sb.Append(ControlChars.CrLf)
                sb.Append(ControlChars.CrLf)
                sb.Append(Link.Text)
                sb.Append(" (")

                If (_UpdateNotice = True) Then
                    If (_Beta = True) Then
                        sb.Append(Me._BetaURL)
                    Else
                        sb.Append("http://www.product-site.example/downloads.aspx")
                    End If
                Else
                    Select Case _Engine.ToLower
                        Case "ruby", "rubyscript"
                            sb.Append("http://www.product-site.example/guide/ow.asp?RubyScript")

                        Case "python"
                            sb.Append("http://www.product-site.example/guide/ow.asp?PythonScript")

                        Case "php", "activephp", "phpscript"
                            sb.Append("http://www.product-site.example/guide/ow.asp?PhpScript")

                        Case "perl", "perlscript"
                            sb.Append("http://www.product-site.example/guide/ow.asp?PerlScript")

                        Case Else
                            sb.Append("http://www.product-site.example/wiki")
                    End Select
                End If

                sb.Append(")")
            End If

            Clipboard.SetDataObject(sb.ToString)

            sb = Nothing

        ElseIf e.KeyData = Keys.Escape Then
            Call Me.Close()
        End If
    End Sub
    Private Sub MessageBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        ' Takes focus back to the form after a click, so the next key goes to MessageBox_KeyDown.
        Me.Focus()
    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        ' Buttons are placed from the right edge with 5-pixel gaps. With client width 400 and
        ' 75-wide buttons, Cancel is at 315 and No at 235. OK takes Cancel's slot for the Ok style
        ' and No's otherwise, and Yes sits left of OK, at 155 in that case.
        cmdCancel.Location = New Point(Me.ClientSize.Width - cmdCancel.Width - 10, Me.ClientSize.Height - 5 - cmdCancel.Height)

        cmdNo.Location = New Point(cmdCancel.Left - cmdCancel.Width - 5, Me.ClientSize.Height - 5 - cmdNo.Height)

        If _MessageStyle = MessageStyle.Ok Then
            cmdOK.Location = cmdCancel.Location
        Else
            cmdOK.Location = cmdNo.Location
        End If

        cmdYes.Location = New Point(cmdOK.Left - cmdOK.Width - 5, Me.ClientSize.Height - 5 - cmdYes.Height)

        Dim g As Graphics
        Dim sz As SizeF

        g = lblMessage.CreateGraphics()
        ' Re-wraps the message to the new width, the same way InitDialog does.
        sz = g.MeasureString(lblMessage.Text, lblMessage.Font, Me.ClientSize.Width - 32)
        g.Dispose()
        g = Nothing

        lblMessage.Width = CInt(sz.Width)
        lblMessage.Height = CInt(sz.Height)

        txtMore.Width = Me.ClientSize.Width - 32

        ' Room left for the details below txtMore's top, keeping 79 pixels for the More button and
        ' the buttons row. Client height 400 with top 80 gives 241.
        Dim txtHeight As Integer = Me.ClientSize.Height - txtMore.Top - 79

        ' The button caption acts as the expanded flag. The text box only grows to fill the form
        ' when more than 168 pixels are available, otherwise it keeps its current height.
        If cmdMore.Text = "&Less Information" Then
            If (txtHeight > 168) Then
                txtMore.Height = txtHeight
            End If

            cmdMore.Top = txtMore.Top + txtMore.Height + 5
        End If

        MyBase.OnResize(e)
    End Sub

    ''' <summary>
    ''' DialogResult is set before Close, so a caller of ShowDialog receives the button that was
    ''' pressed.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmdNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNo.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.No
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdYes.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.Close()
    End Sub

    Private Sub cmdMore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMore.Click
        ' The caption tells which state the dialog is in: "&More Information" means collapsed. The
        ' ampersand makes the following letter the access key.
        If cmdMore.Text = "&More Information" Then
            cmdMore.Text = "&Less Information"

            ' Rebuilds InitDialog's height formula for the case with details, then adds the text
            ' box plus a 10-pixel gap.
            Me.Height = 20 + lblMessage.Height + 100 + cmdMore.Height + 5 + (10 + txtMore.Height)
            cmdMore.Top = txtMore.Top + txtMore.Height + 5
            txtMore.Visible = True

            _MinimizeMoreSize = Me.Size
            _MinimizeMoreSize.Width = _MinimizeNoMoreSize.Width
            Me.MinimumSize = _MinimizeMoreSize
        Else
            Me.MinimumSize = _MinimizeNoMoreSize
            cmdMore.Text = "&More Information"
            ' Subtracts the current text box height, which OnResize may have enlarged, so the form
            ' drops by exactly what the details take up now.
            Me.Height = Me.Height - (10 + txtMore.Height)
            cmdMore.Top = lblMessage.Top + lblMessage.Height + 10
            txtMore.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Call after construction. It replaces the message and title and reruns InitDialog for the new
    ''' text.
    ''' </summary>
    Public Sub EngineError(ByVal WidgetName As String, ByVal engine As String)
        Me._Engine = engine

        Dim bufText As New StringBuilder
        bufText.Append(WidgetName)
        bufText.Append(" could not be loaded.")
        bufText.Append(ControlChars.CrLf)
        bufText.Append("A script engine for ")
        bufText.Append(engine)
        bufText.Append(" has not been installed!")
        bufText.Append(ControlChars.CrLf)
        bufText.Append(ControlChars.CrLf)

        _Message = bufText.ToString
        _Title = "Widget ScriptEngine Error"

        Call InitDialog()

        bufText = Nothing


        ' Same engine groups as the targets in LinkClicked, so the caption and the target stay
        ' paired.
        Select Case _Engine.ToLower
            Case "ruby", "rubyscript"
                Link.Text = "RubyScript FAQ - READ THIS!"

            Case "python"
                Link.Text = "Python FAQ - READ THIS!"

            Case "php", "activephp", "phpscript"
                Link.Text = "PHPScript FAQ - READ THIS!"

            Case "perl", "perlscript"
                Link.Text = "PerlScript FAQ - READ THIS!"

            Case Else
                Link.Text = "Kapsules User Guide"
        End Select
        ' Places the link 5 pixels below where its height would end at the label bottom, inside
        ' the blank lines that both this message and InitDialog append.
        Link.Top = (lblMessage.Top + lblMessage.Height) - Link.Height + 5
        Link.Visible = True
    End Sub
    Public Sub UpdateNotice(ByVal ver As String, ByVal url As String, Optional ByVal Beta As Boolean = False)
        ' The flags are set before InitDialog so that the link target and the Ctrl+C copy use the
        ' download branch.
        Me._UpdateNotice = True
        Me._Beta = Beta
        ' The url argument is used only when Beta is True. Otherwise the fixed downloads page is
        ' opened.
        Me._BetaURL = url

        Link.Text = "Click here to download!"

        Dim bufText As New StringBuilder
        bufText.Append("A new ")
        If (Beta) Then
            bufText.Append("BETA ")
        End If
        bufText.Append("version of Kapsules is available!")
        bufText.Append(ControlChars.CrLf)
        bufText.Append(ControlChars.CrLf)

        If (Beta) Then
            bufText.Append("Beta ")
        End If
        bufText.Append("Version ")
        bufText.Append(ver)
        bufText.Append(ControlChars.CrLf)
        bufText.Append(ControlChars.CrLf)

        _Message = bufText.ToString
        _Title = "New Kapsules Version"

        bufText = Nothing

        Call InitDialog()

        Link.Top = (lblMessage.Top + lblMessage.Height) - Link.Height + 5
        Link.Visible = True
    End Sub
    Private Sub LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Try
            Dim psi As New System.Diagnostics.ProcessStartInfo()
            ' Shell execute lets a URL open in the default browser instead of being run as a
            ' program.
            psi.UseShellExecute = True

            If (_UpdateNotice = True) Then
                If (_Beta = True) Then
                    psi.FileName = Me._BetaURL
                Else
                    psi.FileName = "http://www.product-site.example/downloads.aspx"
                End If
            Else
                Select Case _Engine.ToLower
                    Case "ruby", "rubyscript"
                        psi.FileName = "http://www.product-site.example/guide/ow.asp?RubyScript"

                    Case "python"
                        psi.FileName = "http://www.product-site.example/guide/ow.asp?PythonScript"

                    Case "php", "activephp", "phpscript"
                        psi.FileName = "http://www.product-site.example/guide/ow.asp?PhpScript"

                    Case "perl", "perlscript"
                        psi.FileName = "http://www.product-site.example/guide/ow.asp?PerlScript"

                    Case Else
                        psi.FileName = "http://www.product-site.example/wiki"
                End Select
            End If

            ' For Mono: Process.Start no longer hands a URL to the desktop's opener, so xdg-open gets it.
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                ' The URL becomes the argument to xdg-open.
                psi.Arguments = psi.FileName
                psi.FileName = "xdg-open"
            End If
            System.Diagnostics.Process.Start(psi)
        Catch ex As Win32Exception
            ' Only Win32Exception is caught here. Other exceptions from Process.Start propagate to
            ' the caller.
            MsgBox("There was an error launching the Kapsules homepage.")
        End Try
    End Sub
End Class
