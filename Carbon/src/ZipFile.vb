Namespace Zip

    ''' <summary>
    ''' A zip archive on disk, extracted through System.IO.Compression.
    ''' </summary>
    Public Class ZipFile

        Private _Path As String

        Public Shared Function Read(ByVal Path As String) As ZipFile
            Dim Archive As New ZipFile
            Archive._Path = Path
            Return Archive
        End Function

        Public Sub ExtractAll(ByVal Folder As String)
            System.IO.Compression.ZipFile.ExtractToDirectory(_Path, Folder)
        End Sub

    End Class

End Namespace
