Imports System.Security.Cryptography
Imports System.Text
Imports System.Drawing.Drawing2D
Imports System.IO

''' <summary>
''' Holds state shared across the application: the main form, one ScreenShot instance, snap
''' coordinates, the application path and the combined app and theme settings. Encrypt and Decrypt
''' are a matched pair: Encrypt DES-encrypts the UTF-8 bytes of a string and returns Base64, and
''' Decrypt reverses it. Both return String.Empty on any exception, so a failure cannot be told
''' apart from an empty input.
''' </summary>
Module modMain
	Friend Main As frmMain
	''' <summary>
	''' A single shared capture object whose ShotImage is replaced on each TakeShot.
	''' </summary>
	Friend _Screen As New ScreenShot
	Friend SnapCoords As Point = Point.Empty
    Friend ApplicationPath As String

    Friend Settings As New CombinedSettings
    ''' <summary>
    ''' A value type, so copying Settings into a local copies both members, and changes to the copy
    ''' do not reach the shared field.
    ''' </summary>
    Friend Structure CombinedSettings
        Public App As AppSettings
        Public Theme As ThemeToolbox.RumshotTheme
    End Structure
#Region "Data Structures"
    Friend Structure AppSettings
        Public SavedFilename As String
        Public TargetDir As String

        Public SsImageFormat As String
        Public PreviewImageFormat As String
        Public JpgQuality As Integer

        Public CurrentTheme As String
        Public BgColor As String
        Public PreviewSize As Size
        Public ShowSolidBackground As Boolean
        Public UpdateRealtime As Boolean
        Public SaveSsDiff As Boolean

        'FTP Variables!
        Public FtpSave As Boolean
        Public FtpUsername As String
        Public FtpPassword As String
        Public FtpAddress As String
        Public FtpPort As String
        Public FtpTarget As String
    End Structure
#End Region

    Public Function Encrypt(ByVal value As String) As String
        Dim key As Byte() = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}


        Try
            ' DES needs an 8-byte key and IV; a different length makes CreateEncryptor throw, and
            ' Encrypt then returns an empty string.
            Dim iv As Byte() = ASCIIEncoding.UTF8.GetBytes("CHANGEME")
            Dim des As New DESCryptoServiceProvider
            Dim inputByteArray As Byte() = ASCIIEncoding.UTF8.GetBytes(value)

            Dim ms As New MemoryStream
            Dim cs As New CryptoStream(ms, des.CreateEncryptor(iv, key), CryptoStreamMode.Write)

            cs.Write(inputByteArray, 0, inputByteArray.Length)
            ' Writes the padded last block, so a 5-byte input becomes 8 bytes of ciphertext and 12
            ' Base64 characters; without this call the stream would lack the final block.
            cs.FlushFinalBlock()

            Return Convert.ToBase64String(ms.ToArray)

        Catch ex As Exception

            Return String.Empty

        End Try
    End Function
    ''' <summary>
    ''' Decrypts a string.
    ''' </summary>
    ''' <param name="value">The string to decrypt.</param>
    ''' <returns>A string</returns>
    Public Function Decrypt(ByVal value As String) As String
        Dim key As Byte() = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
        Dim iv As Byte() = New Byte() {}
        ' A value of Nothing throws here, outside the Try, so the caller gets an exception instead
        ' of an empty string.
        Dim inputByteArray As Byte() = New Byte(value.Length) {}

        Try

            iv = ASCIIEncoding.UTF8.GetBytes("CHANGEME")

            Dim des As New DESCryptoServiceProvider

            ' Text that is not valid Base64 throws here and ends up as an empty result.
            inputByteArray = Convert.FromBase64String(value)

            Dim ms As New MemoryStream
            Dim cs As New CryptoStream(ms, des.CreateDecryptor(iv, key), CryptoStreamMode.Write)

            cs.Write(inputByteArray, 0, inputByteArray.Length)
            ' Data encrypted with other key bytes usually fails the padding check at this point,
            ' which also yields an empty string.
            cs.FlushFinalBlock()

            Return Encoding.UTF8.GetString(ms.ToArray)

        Catch ex As Exception

            Return String.Empty

        End Try
    End Function

End Module
