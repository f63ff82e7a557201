Imports System.IO
Imports System.Drawing.Imaging
Imports System.Reflection

Public Class ThemeToolbox
    ''' <summary>
    ''' Holds a theme folder path that no code in this class reads or writes.
    ''' </summary>
    Public Shared ThemeDir As String

    ''' <summary>
    ''' Extracts a theme package to the Rumshot\Temp folder under the application data folder using the Carbon .ZIP Library (Carbon.Zip)
    ''' If extracted succesfully, it should return a String representing the path that was created to where the 
    ''' theme was extracted.
    ''' </summary>
    ''' <param name="Path">The path of the theme package eg: C:\Themes\mytheme.rst</param>
    ''' <returns>Returns a string if succesfully extracted, otherwise it returns string.empty</returns>
    Public Shared Function ExtractTheme(ByVal Path As String) As String
        ' FileInfo is used only for Name and Extension. For example, "C:\Themes\wide.rstheme"
        ' gives Name "wide.rstheme" and Extension ".rstheme", so the package extracts to
        ' ApplicationData\Rumshot\Temp\wide.
        Dim x As New IO.FileInfo(Path)

        Dim currentDir As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Rumshot\Temp\" & x.Name.Replace(x.Extension, String.Empty)
        Try
            Dim currfile As Carbon.Zip.ZipFile
            ' Any failure here, such as a missing file or a file that is not a zip archive, falls
            ' to the Catch and yields String.Empty, which LoadTheme treats as "no theme".
            currfile = Carbon.Zip.ZipFile.Read(Path)
            currfile.ExtractAll(currentDir)
            ' Builds the same path as currentDir, so callers get the folder the entries were just
            ' written into.
            Return Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Rumshot\Temp\" & x.Name.Replace(x.Extension, String.Empty)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Loads up the theme and returns the theme object.
    ''' </summary>
    ''' <param name="File">Theme to load.</param>
    ''' <returns>RumshotTheme object</returns>
    Public Shared Function LoadTheme(ByVal File As FileInfo) As RumshotTheme
        ' The package is unpacked into a temporary folder and read from there, and the Finally
        ' block deletes that folder. Every image is therefore copied into memory before the folder
        ' goes away.
        Dim dir As String = ExtractTheme(File.FullName)
        ' A package that could not be extracted gives no folder and no theme.
        If dir = String.Empty Then Return Nothing

        Try
            ' rstheme.xml must sit at the root of the package. If it is missing or not valid XML,
            ' XmlError is set, no theme is built, and execution falls through to the Return
            ' Nothing at the end.
            Dim xml As New Carbon.XmlManager(dir & "\rstheme.xml", Carbon.XmlManager.XML_TYPE.XML_EXTERNAL)

            If xml.XmlError = False Then
                Dim newRSTTheme As New RumshotTheme
                Dim ImagePath As String
                newRSTTheme.Filename = File.Name
                newRSTTheme.Name = xml.Item("rstheme/name", "", False)
                newRSTTheme.Author = xml.Item("rstheme/author", "", False)
                newRSTTheme.Date = xml.Item("rstheme/date", "", False)
                newRSTTheme.Desc = xml.Item("rstheme/desc", "", False)
                newRSTTheme.Email = xml.Item("rstheme/email", "", False)
                newRSTTheme.Www = xml.Item("rstheme/www", "", False)
                newRSTTheme.Version = xml.Item("rstheme/version", "", False)

                ' These fields are Integers, so the text from the XML is converted implicitly.
                ' Text that is not a number makes the conversion throw, and the Catch below turns
                ' that into a Nothing result.
                newRSTTheme.ShotX = xml.Item("rstheme/shot/x", "", False)
                newRSTTheme.ShotY = xml.Item("rstheme/shot/y", "", False)
                newRSTTheme.ShotWidth = xml.Item("rstheme/shot/width", "", False)
                newRSTTheme.ShotHeight = xml.Item("rstheme/shot/height", "", False)
                newRSTTheme.ShotLayerPos = xml.Item("rstheme/shot/layerpos", "", False)


                ' Get the shot mask.

                Dim PathToShotMask As String = dir & "\" & xml.Item("rstheme/shot/mask", "", False)

                If (System.IO.File.Exists(PathToShotMask) = True) Then
                    ' The image reads its stream as long as it lives, so it gets a copy in memory that stays open.
                    Dim str As New MemoryStream(System.IO.File.ReadAllBytes(PathToShotMask))
                    newRSTTheme.ShotMask = Image.FromStream(str)
                    ' This only drops the local reference; the image keeps the stream alive.
                    str = Nothing
                End If
                newRSTTheme.PreviewWidth = xml.Item("rstheme/preview/width", "", False)
                newRSTTheme.PreviewHeight = xml.Item("rstheme/preview/height", "", False)


                Dim thmList As ArrayList

                ' Each rstheme/layer element becomes one RumshotThemeLayer, in document order. The
                ' list items are XmlNodes, as the cast below requires.
                thmList = xml.List("rstheme/layer", True)

                For i As Integer = 0 To thmList.Count - 1
                    Dim x As New RumshotTheme.RumshotThemeLayer
                    x.Images = New Generic.List(Of RumshotTheme.RumshotThemeLayerImage)
                    Dim xcnodes As Xml.XmlNodeList = CType(thmList.Item(i), Xml.XmlNode).ChildNodes
                    For ix As Integer = 0 To xcnodes.Count - 1
                        Dim _Node As Xml.XmlNode = xcnodes.Item(ix)
                        ' Children that are not image elements, including whitespace and comments,
                        ' are ignored.
                        If _Node.Name = "image" Then
                            Dim layerimage As New RumshotTheme.RumshotThemeLayerImage

                            ' If an image element has no filename child, SelectSingleNode returns
                            ' Nothing and InnerXml throws. The Catch then discards the whole
                            ' theme.
                            ImagePath = _Node.SelectSingleNode("filename").InnerXml

                            ImagePath = (dir & "\") & ImagePath

                            ' An image whose file is absent is skipped without an error, but its
                            ' layer is still added and may end up with no images.
                            If (System.IO.File.Exists(ImagePath) = True) Then
                                Dim str As New MemoryStream(System.IO.File.ReadAllBytes(ImagePath))
                                layerimage.LayerImage = Image.FromStream(str)
                                str = Nothing
                                ' CInt parses the text and rounds to even, so "12.5" gives 12 and
                                ' "13.5" gives 14. Text that is not a number throws and discards
                                ' the theme.
                                layerimage.Width = CInt((_Node.SelectSingleNode("width").InnerXml))
                                layerimage.Height = CInt(_Node.SelectSingleNode("height").InnerXml)
                                layerimage.X = CInt(_Node.SelectSingleNode("x").InnerXml)
                                layerimage.Y = CInt(_Node.SelectSingleNode("y").InnerXml)
                                x.Images.Add(layerimage)
                            End If
                        End If

                    Next
                    newRSTTheme.Layers.Add(x)
                Next

                ' Returning from inside Try still runs the Finally block, so the temporary folder
                ' is deleted before the caller gets the theme.
                Return newRSTTheme


            End If
        Catch ex As Exception
        Finally
            ' Runs on success, on an XML error, and after a caught exception alike, so no
            ' extracted folder is kept.
            Dim delDir As New IO.DirectoryInfo(dir)
            Try
                If (delDir.Exists) Then
                    delDir.Delete(True)
                End If

            Catch ioEx As IO.IOException
                ' Directory not writable, or a file has been left open or the directory is still in use.
                ' As a last resort, try and delete all the files.
                Try
                    If (delDir.Exists) Then
                        ' GetFiles lists only the top-level files. After those are removed, the
                        ' recursive delete is tried once more. Any failure in this block is
                        ' swallowed, so cleanup never makes LoadTheme throw.
                        For Each fInfo As FileInfo In delDir.GetFiles()
                            fInfo.Delete()
                        Next
                        'I beg you, Please delete! :~(
                        delDir.Delete(True)
                    End If
                Catch ex As Exception
                    ' Well.. yes, I know, Catching and doing absolutely nothing.
                    ' If it fails, then what can we do anyway?
                End Try
            End Try
            delDir = Nothing
        End Try
        ' Reached when XmlError was set or an exception was caught.
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the same fields as LoadTheme, but from the embedded "default.rstheme" text and without
    ''' extraction or a Try. A bad value therefore throws to the caller. Filename and ShotMask are
    ''' left unset.
    ''' </summary>
    Public Shared Function LoadDefaultTheme() As RumshotTheme


        Dim newRSTTheme As New RumshotTheme
        Dim ImagePath As String

        ' XML_INTERNAL is passed the XML text itself; LoadTheme passes a file path instead.
        Dim xml As New Carbon.XmlManager(GetTextResource("default.rstheme"), Carbon.XmlManager.XML_TYPE.XML_INTERNAL)


        newRSTTheme.Name = xml.Item("rstheme/name", "", False)
        newRSTTheme.Author = xml.Item("rstheme/author", "", False)
        newRSTTheme.Date = xml.Item("rstheme/date", "", False)
        newRSTTheme.Desc = xml.Item("rstheme/desc", "", False)
        newRSTTheme.Email = xml.Item("rstheme/email", "", False)
        newRSTTheme.Www = xml.Item("rstheme/www", "", False)
        newRSTTheme.Version = xml.Item("rstheme/version", "", False)

        newRSTTheme.ShotX = xml.Item("rstheme/shot/x", "", False)
        newRSTTheme.ShotY = xml.Item("rstheme/shot/y", "", False)
        newRSTTheme.ShotWidth = xml.Item("rstheme/shot/width", "", False)
        newRSTTheme.ShotHeight = xml.Item("rstheme/shot/height", "", False)
        newRSTTheme.ShotLayerPos = xml.Item("rstheme/shot/layerpos", "", False)


        newRSTTheme.PreviewWidth = xml.Item("rstheme/preview/width", "", False)
        newRSTTheme.PreviewHeight = xml.Item("rstheme/preview/height", "", False)


        Dim thmList As ArrayList
        thmList = xml.List("rstheme/layer", True)

        For i As Integer = 0 To thmList.Count - 1
            Dim x As New RumshotTheme.RumshotThemeLayer
            x.Images = New Generic.List(Of RumshotTheme.RumshotThemeLayerImage)
            Dim xcnodes As Xml.XmlNodeList = CType(thmList.Item(i), Xml.XmlNode).ChildNodes
            For ix As Integer = 0 To xcnodes.Count - 1
                Dim _Node As Xml.XmlNode = xcnodes.Item(ix)
                If _Node.Name = "image" Then
                    Dim layerimage As New RumshotTheme.RumshotThemeLayerImage

                    ImagePath = _Node.SelectSingleNode("filename").InnerXml

                    ' Every image of the built-in theme gets the embedded "defaultborder.png",
                    ' whatever its filename element says. Each call returns a new Bitmap, so
                    ' disposing one image leaves the others usable.
                    layerimage.LayerImage = GetImageResource("defaultborder.png")
                    ' The InnerXml text is converted implicitly to Integer, so a value that is not
                    ' a number throws here.
                    layerimage.Width = _Node.SelectSingleNode("width").InnerXml
                    layerimage.Height = _Node.SelectSingleNode("height").InnerXml
                    layerimage.X = _Node.SelectSingleNode("x").InnerXml
                    layerimage.Y = _Node.SelectSingleNode("y").InnerXml

                    x.Images.Add(layerimage)
                End If

            Next
            newRSTTheme.Layers.Add(x)
        Next

        Return newRSTTheme

    End Function


    Public Shared Function GetImageResource(ByVal FileName As String) As Image

        Dim f As Stream = Nothing

        Try
            ' GetCallingAssembly is the assembly of the method that called this function, so
            ' resources are looked up there. When LoadDefaultTheme is the caller, that is this
            ' assembly.
            Dim c As Assembly = Assembly.GetCallingAssembly()

            ' Resource names carry the "RumShot." prefix; for example, "defaultborder.png" is
            ' looked up as "RumShot.defaultborder.png". An unknown name gives Nothing, and the
            ' function then returns Nothing.
            f = c.GetManifestResourceStream("RumShot." & FileName)

            If Not f Is Nothing Then
                ' The bitmap reads its stream as long as it lives, so it gets a copy that outlives f.
                Dim Copy As New MemoryStream
                f.CopyTo(Copy)
                Return New Bitmap(Copy)
            End If
        Catch ex As Exception

        Finally
            If Not f Is Nothing Then
                ' The resource stream is disposed even after the Return above; only the
                ' MemoryStream copy stays with the bitmap.
                f.Dispose()
            End If
            f = Nothing

        End Try

        Return Nothing

    End Function


    Public Shared Function GetTextResource(ByVal FileName As String) As String

        Dim f As Stream = Nothing

        Try
            Dim c As Assembly = Assembly.GetCallingAssembly()

            ' Uses the same "RumShot." naming as GetImageResource. A missing resource gives
            ' String.Empty, while an exception while reading ends at the Return Nothing below.
            f = c.GetManifestResourceStream("RumShot." & FileName)

            If Not f Is Nothing Then
                Dim x As New StreamReader(f)
                Dim textResource As String = x.ReadToEnd
                Return textResource
            End If
            Return String.Empty
        Catch ex As Exception
        Finally
            If Not f Is Nothing Then
                f.Dispose()
            End If
            f = Nothing
        End Try
        Return Nothing

    End Function

    ''' <summary>
    ''' A serializable holder for one theme. Layers is created with each instance, so loaders can
    ''' Add to it straight away.
    ''' </summary>
    <Serializable()> _
    Public Class RumshotTheme
        Implements IComparable, IDisposable
        Public Name As String
        Public Desc As String
        Public [Date] As String
        Public Version As String
        Public Author As String
        Public Email As String
        Public Www As String

        Public Filename As String

        Public ImageWidth As Integer
        Public ImageHeight As Integer
        Public ShotX As Integer
        Public ShotY As Integer
        Public ShotWidth As Integer
        Public ShotHeight As Integer
        Public ShotLayerPos As Integer
        Public ShotMask As Bitmap
        Public Layers As New Generic.List(Of RumshotThemeLayer)
        Public PreviewWidth As Integer
        Public PreviewHeight As Integer

        Public Function Clone() As RumshotTheme
            Dim x As New RumshotTheme

            Return x

        End Function

        ''' <summary>
        ''' Orders themes by Name using String.CompareTo. obj must be a RumshotTheme, because CType
        ''' throws for any other type.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Dim y As RumshotTheme = CType(obj, RumshotTheme)
            Return Me.Name.CompareTo(y.Name)
        End Function

        ' To detect redundant calls
        Private disposedValue As Boolean = False

        ' IDisposable
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' disposedValue makes every call after the first do nothing.
            If Not Me.disposedValue Then
                If disposing Then
                    ' Free other state (managed objects).
                    If Not Me.ShotMask Is Nothing Then
                        ' The mask and all layer bitmaps are GDI+ images. After Dispose the theme
                        ' can no longer be drawn.
                        Me.ShotMask.Dispose()
                        Me.ShotMask = Nothing
                    End If
                    For Each lay As RumshotThemeLayer In Me.Layers
                        For Each img As RumshotThemeLayerImage In lay.Images
                            img.LayerImage.Dispose()
                            img.LayerImage = Nothing
                        Next
                    Next
                End If

            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Do not change or add Overridable to these methods.
        ' Put cleanup code in Dispose(ByVal disposing As Boolean).
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        <Serializable()> _
        Public Structure RumshotThemeLayerImage
            Public LayerImage As Bitmap
            Public Width As Integer
            Public Height As Integer
            Public X As Integer
            Public Y As Integer
        End Structure
        <Serializable()> _
        Public Structure RumshotThemeLayer
            Public Images As Generic.List(Of RumshotThemeLayerImage)
        End Structure

    End Class

End Class
