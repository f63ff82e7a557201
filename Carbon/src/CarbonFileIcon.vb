''' <summary>
''' Shared helpers that turn shell icon handles into System.Drawing.Icon objects. They clone each
''' icon before the shell handle is destroyed.
''' </summary>
Public Class CarbonFileIcon

    Private Const MAX_PATH As Integer = 256
    Private Const FILE_ATTRIBUTE_DIRECTORY As Integer = 16
    Private Const FILE_ATTRIBUTE_NORMAL As Integer = &H80

    Private Const IDI_APPLICATION As Integer = 32512

    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, CharSet:=System.Runtime.InteropServices.CharSet.Ansi)> _
    Private Structure SHFILEINFO
        Public hIcon As IntPtr
        Public iIcon As Integer
        Public dwAttributes As Integer

        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> Public szDisplayName As String
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> Public szTypeName As String

        ''' <summary>
        ''' The Boolean argument is ignored. It exists because a structure cannot declare a
        ''' parameterless Sub New.
        ''' </summary>
        Public Sub New(ByVal B As Boolean)
            Me.hIcon = IntPtr.Zero
            Me.iIcon = 0
            Me.dwAttributes = 0
            Me.szDisplayName = Nothing
            Me.szTypeName = Nothing
        End Sub
    End Structure

    <Flags()> _
    Private Enum SHGFI
        ICON = &H100
        DISPLAYNAME = &H200
        TYPENAME = &H400
        ATTRIBUTES = &H800
        ICONLOCATION = &H1000
        EXETYPE = &H2000
        SYSICONINDEX = &H4000
        LINKOVERLAY = &H8000
        SELECTED = &H10000
        ATTR_SPECIFIED = &H20000
        LARGEICON = &H0     ' large icon 
        SMALLICON = &H1     ' small icon 
        OPENICON = &H2      ' open icon 
        SHELLICONSIZE = &H4 ' shell size icon 
        PIDL = &H8          'pszPath is a pidl
        USEFILEATTRIBUTES = &H10
        ADDOVERLAYS = &H20  'apply the appropriate overlays
        OVERLAYINDEX = &H40  'Get the index of the overlay
    End Enum

    ''' <summary>
    ''' SmallIcon and LargeIcon equal the SHGFI SMALLICON and LARGEICON bits, so GetFileIcon ORs
    ''' them straight into the flags.
    ''' </summary>
    Public Enum IconSize
        SmallIcon = 1
        LargeIcon = 0
        Shell = 2
    End Enum

    Public Enum FolderIconType
        Open = 0
        Closed = 1
    End Enum

    Private Declare Auto Function SHGetFileInfo Lib "shell32" (ByVal pszPath As String, _
                                          ByVal dwFileAttributes As Integer, ByRef psfi As  _
                                          SHFILEINFO, ByVal cbFileInfo As Integer, ByVal uFlagsn _
                                          As SHGFI) As Integer


    Private Declare Auto Function DestroyIcon Lib "User32.dll" (ByVal hIcon As IntPtr) As Int32

    ''' <summary>
    ''' Extract an icon from a DLL or EXE
    ''' </summary>
    ''' <param name="Path">File path where icon is to be extracted from</param>
    ''' <param name="Extract">Set to True to try to extract icon from file, otherwise returns the icon associated with the extension</param>
    ''' <param name="IconSize">Size of the icon to be extracted</param>
    ''' <param name="SaveIconPath">Set this to EMPTY_STRING to avoid saving icon to a file, else the path where icon can be saved</param>
    ''' <returns>Icon</returns>
    ''' <remarks>Extract Icon from a DLL or EXE, uses EXE path and will try SHGFI_USEFILEATTRIBUTES<br/>
    ''' First, get the icon associated with a file, if that fails then we try to extract it<br/>
    ''' If we fail to extract the icon then the fail safe icon value is returned<br/>
    ''' We need to free the icon handle here before returning the Icon.
    ''' </remarks>
    Public Shared Function GetFileIcon(ByVal Path As String, Optional ByVal Extract As Boolean = False, Optional ByVal IconSize As IconSize = IconSize.SmallIcon, Optional ByVal SaveIconPath As String = "") As System.Drawing.Icon

        Dim fi As Integer
        Dim flags As SHGFI
        Dim thumb As IntPtr
        Dim fiIcon As New SHFILEINFO(True)

        '//Return specified icon size
        fi = System.Runtime.InteropServices.Marshal.SizeOf(fiIcon)
        ' USEFILEATTRIBUTES makes the shell answer from the name and the attributes passed, so the
        ' file does not have to exist.
        flags = SHGFI.ICON Or SHGFI.USEFILEATTRIBUTES

        If Extract = False Then
            '//Return System Shell icon
            If IconSize = IconSize.Shell Then
                flags = flags Or SHGFI.SHELLICONSIZE
            Else
                flags = (flags Or IconSize)
            End If
            '//Get icon from file extension
            SHGetFileInfo(Path, 256, fiIcon, fi, flags)
            thumb = fiIcon.hIcon

        End If

        Dim ico As IntPtr

        ' Fallback chain: each later step runs only while thumb is still zero. The order is shell
        ' lookup, ExtractIconEx, ExtractIcon, ExtractAssociatedIcon, and last the stock
        ' application icon.
        If thumb.ToInt32() = 0 Then
            ExtractIconEx(Path, IconSize, ico, thumb, 1)
            ' SmallIcon takes the small icon and the other sizes the large one; the other is destroyed.
            If IconSize = IconSize.SmallIcon Then
                DestroyIcon(ico)
            Else
                DestroyIcon(thumb)
                thumb = ico
            End If
        End If

        ' For ExtractIcon and ExtractAssociatedIcon the size value is passed as an icon index, so
        ' Shell (2) is reduced to LargeIcon (0) first.
        If IconSize = IconSize.Shell Then
            IconSize = IconSize.LargeIcon
        End If

        If thumb.ToInt32() = 0 Then
            thumb = ExtractIcon(0, Path, IconSize)
            ' 1 means the file holds no icons, as a document does, so the fallbacks below still run.
            If thumb.ToInt32() = 1 Then thumb = IntPtr.Zero
        End If

        Dim lngRtn As Int32
        lngRtn = IconSize

        If thumb.ToInt32() = 0 Then
            thumb = ExtractAssociatedIcon(0, Path, lngRtn)
        End If

        ' The stock application icon is shared, so it is not destroyed below.
        Dim StockIcon As Boolean = (thumb.ToInt32() = 0)
        If StockIcon Then
            thumb = LoadIcon(0, New IntPtr(IDI_APPLICATION))
        End If

        ' The clone must be taken before DestroyIcon below, because FromHandle only wraps the
        ' handle.
        Dim Icon As System.Drawing.Icon = Icon.FromHandle(thumb).Clone()


        If Not StockIcon Then
            DestroyIcon(thumb)
        End If

        ' An empty SaveIconPath skips saving. Any other path is created or overwritten because of
        ' FileMode.Create.
        If SaveIconPath.Equals(String.Empty) = False Then
            Dim IconStream As System.IO.FileStream = New System.IO.FileStream(SaveIconPath, IO.FileMode.Create)
            Icon.Save(IconStream)
            IconStream.Close()
        End If

        Return Icon

    End Function

    ' The icon handles are IntPtr: for Mono, where a handle is a 64-bit pointer.
    Private Declare Function ExtractIcon Lib "shell32.dll" Alias "ExtractIconA" (ByVal hInst As Integer, ByVal lpszExeFileName As String, ByVal nIconIndex As Integer) As IntPtr

    Private Declare Function ExtractAssociatedIcon Lib "shell32.dll" Alias "ExtractAssociatedIconA" (ByVal hInst As Integer, ByVal lpIconPath As String, ByRef lpiIcon As Integer) As IntPtr

    ' The stock icons are numeric resource ids, passed in the name's place.
    Private Declare Function LoadIcon Lib "user32.dll" Alias "LoadIconA" (ByVal hInstance As Integer, ByVal lpIconName As IntPtr) As IntPtr

    Private Declare Function ExtractIconEx Lib "shell32.dll" Alias "ExtractIconExA" (ByVal lpszFile As String, ByVal nIconIndex As Integer, _
            ByRef phiconLarge As IntPtr, ByRef phiconSmall As IntPtr, ByVal nIcons As Integer) As Integer

    ''' <summary>
    ''' The returned Icon wraps the HICON from GetHicon. Disposing the temporary bitmap does not
    ''' free that handle.
    ''' </summary>
    Public Shared Function ImageToIcon(ByVal SourceImage As System.Drawing.Image) As System.Drawing.Icon

        Dim bmSmall As Bitmap = New System.Drawing.Bitmap(SourceImage)

        Dim Icon As System.Drawing.Icon = System.Drawing.Icon.FromHandle(bmSmall.GetHicon)
        If Not bmSmall Is Nothing Then
            bmSmall.Dispose()
        End If

        Return Icon

    End Function
    ''' <summary>
    ''' Gets the Folder icon of the specified size
    ''' </summary>
    ''' <param name="FolderType">Open or Closed folder type icon</param>
    ''' <param name="Size">Desired size of icon, default is System</param>
    ''' <returns>System.Drawing.Icon</returns>
    Public Shared Function GetFolderIcon(ByVal folderType As FolderIconType, Optional ByVal Size As IconSize = IconSize.Shell) As System.Drawing.Icon

        ' GetFolderIcon passes an empty path with FILE_ATTRIBUTE_DIRECTORY and USEFILEATTRIBUTES,
        ' so the result is the generic folder icon rather than the icon of any real folder.
        Dim SHGFI_FLAGS As SHGFI = SHGFI.ICON Or SHGFI.USEFILEATTRIBUTES

        If folderType = FolderIconType.Open Then
            SHGFI_FLAGS = SHGFI_FLAGS Or SHGFI.OPENICON
        End If

        Select Case Size

            Case IconSize.SmallIcon
                SHGFI_FLAGS = SHGFI_FLAGS Or SHGFI.SMALLICON
                Exit Select

            Case IconSize.LargeIcon
                SHGFI_FLAGS = SHGFI_FLAGS Or SHGFI.LARGEICON
                Exit Select

            ' Shell, and any value other than SmallIcon or LargeIcon, asks for the shell icon
            ' size.
            Case Else
                SHGFI_FLAGS = SHGFI_FLAGS Or SHGFI.SHELLICONSIZE
                Exit Select

        End Select

        ' Get the folder icon
        Dim FileInfo As New SHFILEINFO
        Dim FileName As String = String.Empty

        SHGetFileInfo(FileName, FILE_ATTRIBUTE_DIRECTORY, FileInfo, _
                      System.Runtime.InteropServices.Marshal.SizeOf(FileInfo), _
                      SHGFI_FLAGS)

        ' Load the icon from an HICON handle
        Dim FolderIcon As System.Drawing.Icon = _
            System.Drawing.Icon.FromHandle(FileInfo.hIcon)

        ' Now clone the icon, so that it can be successfully stored in an ImageList
        FolderIcon = DirectCast(FolderIcon.Clone(), System.Drawing.Icon)

        ' Finally, destroy the icon that was returned by SHGetFileInfo.
        DestroyIcon(FileInfo.hIcon)

        ' Return the folder icon to the caller
        Return FolderIcon

    End Function

End Class
