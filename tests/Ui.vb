Imports System.IO
Imports System.IO.Compression

''' <summary>
''' Steps that the tests share: a RumShot start under the test's HOME, answers to the modal
''' dialogs that an action opens, and theme packages written into the theme folder.
''' </summary>
Module Ui

    Public ReadOnly ConfigFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Rumshot", "Rumshot.xml")
    Public ReadOnly ThemeFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Rumshot Themes")

    ''' <summary>
    ''' Removes the settings and themes of earlier tests, then starts RumShot.
    ''' </summary>
    Public Function StartFresh() As RumShot.frmMain
        File.Delete(ConfigFile)
        If Directory.Exists(ThemeFolder) Then Directory.Delete(ThemeFolder, True)
        Return Start()
    End Function

    ''' <summary>
    ''' Opens the main form as My.MyApplication does, visual styles on, and lets it load its
    ''' themes.
    ''' </summary>
    Public Function Start() As RumShot.frmMain
        Application.EnableVisualStyles()
        Dim Main As RumShot.frmMain = RumShot.My.MyProject.Forms.frmMain
        Main.Show()
        Pump(300)
        Return Main
    End Function

    Public Sub Pump(ByVal Milliseconds As Integer)
        Dim Until As Date = Now.AddMilliseconds(Milliseconds)
        Do While Now < Until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>
    ''' Runs Action while a timer hands each modal dialog that it opens to Reply, and returns the
    ''' dialogs' messages in order.
    ''' </summary>
    Public Function Answering(ByVal Action As Action, ByVal Reply As Action(Of Form)) As List(Of String)
        Dim Seen As New List(Of String)
        Dim Answered As New List(Of Form)
        Dim Ticker As New Timer With {.Interval = 100}
        AddHandler Ticker.Tick, Sub()
                                    For Each Dialog As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        If Dialog.Modal AndAlso Dialog.Visible AndAlso Not Answered.Contains(Dialog) Then
                                            Answered.Add(Dialog)
                                            Seen.Add(If(TypeOf Dialog Is Carbon.MessageBox, CType(Dialog, Carbon.MessageBox).lblMessage.Text, Dialog.Text))
                                            Dialog.BeginInvoke(Reply, Dialog)
                                        End If
                                    Next
                                End Sub
        Ticker.Start()
        Try
            Action()
        Finally
            Ticker.Dispose()
        End Try
        Return Seen
    End Function

    ''' <summary>
    ''' Every control of Parent, at any depth.
    ''' </summary>
    Public Iterator Function All(ByVal Parent As Control) As IEnumerable(Of Control)
        For Each Child As Control In Parent.Controls
            Yield Child
            For Each Grandchild As Control In All(Child)
                Yield Grandchild
            Next
        Next
    End Function

    Public Function Find(ByVal Parent As Control, ByVal Caption As String) As Control
        Return All(Parent).FirstOrDefault(Function(Child) Child.Visible AndAlso Child.Text = Caption)
    End Function

    Public Sub Click(ByVal Dialog As Form, ByVal Caption As String)
        CType(Find(Dialog, Caption), Button).PerformClick()
    End Sub

    ''' <summary>
    ''' Raises an input event on Target as its On method does, such as OnKeyDown for a key press.
    ''' </summary>
    Public Sub Raise(ByVal Target As Control, ByVal Method As String, ByVal Args As EventArgs)
        Target.GetType().GetMethod(Method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Target, {Args})
    End Sub

    Public Function Named(ByVal Parent As Control, ByVal Name As String) As Control
        Return All(Parent).First(Function(Child) Child.Name = Name)
    End Function

    ''' <summary>
    ''' Answers a save dialog by typing FileName and saving, and a message box with OK.
    ''' </summary>
    Public Function SavingAs(ByVal FileName As String) As Action(Of Form)
        Return Sub(Dialog)
                   If TypeOf Dialog Is Carbon.MessageBox Then
                       Click(Dialog, "&OK")
                   Else
                       All(Dialog).OfType(Of ComboBox).First(Function(Box) Box.GetType() Is GetType(ComboBox) AndAlso Box.DropDownStyle = ComboBoxStyle.DropDown).Text = FileName
                       Click(Dialog, "Save")
                   End If
               End Sub
    End Function

    ''' <summary>
    ''' Makes the desktop behind every window Left on the left half of the screen and Right on
    ''' the right, as a wallpaper that the X server itself repaints (ImageMagick's display).
    ''' </summary>
    Public Sub Wallpaper(ByVal Left As Color, ByVal Right As Color)
        Dim Screen As Rectangle = SystemInformation.VirtualScreen
        Dim Picture As String = Path.Combine(Path.GetTempPath(), "wallpaper.png")
        Using Halves As New Bitmap(Screen.Width, Screen.Height), g As Graphics = Graphics.FromImage(Halves)
            g.Clear(Left)
            g.FillRectangle(New SolidBrush(Right), Screen.Width \ 2, 0, Screen.Width, Screen.Height)
            Halves.Save(Picture, Imaging.ImageFormat.Png)
        End Using
        Process.Start(New ProcessStartInfo("display", "-window root " & Picture) With {.UseShellExecute = False}).WaitForExit()
    End Sub

    ''' <summary>
    ''' The pixel at X, Y of the preview panel as it is painted.
    ''' </summary>
    Public Function PreviewPixel(ByVal Main As RumShot.frmMain, ByVal X As Integer, ByVal Y As Integer) As Color
        Using Shown As New Bitmap(Main._PanelPreview.Width, Main._PanelPreview.Height)
            Main._PanelPreview.DrawToBitmap(Shown, New Rectangle(Point.Empty, Shown.Size))
            Return Shown.GetPixel(X, Y)
        End Using
    End Function

    ''' <summary>
    ''' Writes a theme package: rstheme.xml with a Width by Height preview and shot area, one
    ''' layer image, and the mask when one is given.
    ''' </summary>
    Public Sub WriteTheme(ByVal FileName As String, ByVal Name As String, ByVal Width As Integer, ByVal Height As Integer, Optional ByVal Mask As Bitmap = Nothing)
        Directory.CreateDirectory(ThemeFolder)
        Dim Xml As String = "<rstheme><name>" & Name & "</name><version>2</version>" &
            "<shot><x>0</x><y>0</y><width>" & Width & "</width><height>" & Height & "</height><layerpos>0</layerpos><mask>mask.png</mask></shot>" &
            "<preview><width>" & Width & "</width><height>" & Height & "</height></preview>" &
            "<layer><image><filename>layer.png</filename><width>" & Width & "</width><height>" & Height & "</height><x>0</x><y>0</y></image></layer></rstheme>"
        Using Archive As New ZipArchive(File.Create(Path.Combine(ThemeFolder, FileName)), ZipArchiveMode.Create)
            Using Writer As New StreamWriter(Archive.CreateEntry("rstheme.xml").Open())
                Writer.Write(Xml)
            End Using
            Using Layer As New Bitmap(Width, Height), Entry As Stream = Archive.CreateEntry("layer.png").Open()
                Layer.Save(Entry, Imaging.ImageFormat.Png)
            End Using
            If Mask IsNot Nothing Then
                Using Entry As Stream = Archive.CreateEntry("mask.png").Open()
                    Mask.Save(Entry, Imaging.ImageFormat.Png)
                End Using
            End If
        End Using
    End Sub

End Module
