''' <summary>
''' Reads and writes an XML document by XPath. A FILE document is saved back to the path it was
''' loaded from.
''' </summary>
Public Class XmlManager

    Public Enum XML_TYPE
        FILE = 0
        XML_EXTERNAL = 1
        XML_INTERNAL = 2
    End Enum

    Private _Document As New Xml.XmlDocument
    Private _Path As String
    Private _Type As XML_TYPE
    Private _XmlError As Boolean

    ''' <summary>
    ''' FILE and XML_EXTERNAL load the file at the path given in Xml; XML_INTERNAL parses Xml
    ''' itself.
    ''' </summary>
    Public Sub New(ByVal Xml As String, ByVal Type As XML_TYPE)
        _Type = Type
        Try
            If Type = XML_TYPE.XML_INTERNAL Then
                _Document.LoadXml(Xml)
            Else
                _Path = Xml
                _Document.Load(Xml)
            End If
        Catch ex As Exception
            _XmlError = True
        End Try
    End Sub

    Public ReadOnly Property XmlError() As Boolean
        Get
            Return _XmlError
        End Get
    End Property

    Public Function NodeExists(ByVal XPath As String) As Boolean
        Return _Document.SelectSingleNode(XPath) IsNot Nothing
    End Function

    Public Sub CreateNode(ByVal Name As String, ByVal ParentXPath As String, ByVal Value As String)
        Dim Node As Xml.XmlNode = _Document.CreateElement(Name)
        Node.InnerText = Value
        _Document.SelectSingleNode(ParentXPath).AppendChild(Node)
    End Sub

    ''' <summary>
    ''' A missing node reads as DefaultValue and, when Create is True, is created with it. Setting
    ''' a missing node creates it.
    ''' </summary>
    Public Property Item(ByVal XPath As String, Optional ByVal DefaultValue As String = "", Optional ByVal Create As Boolean = True) As String
        Get
            Dim Node As Xml.XmlNode = _Document.SelectSingleNode(XPath)
            If Node Is Nothing Then
                If Create Then
                    Me.Item(XPath) = DefaultValue
                End If
                Return DefaultValue
            End If
            Return Node.InnerText
        End Get
        Set(ByVal Value As String)
            Dim Node As Xml.XmlNode = _Document.SelectSingleNode(XPath)
            If Node Is Nothing Then
                Dim Split As Integer = XPath.LastIndexOf("/")
                CreateNode(XPath.Substring(Split + 1), XPath.Substring(0, Split), Value)
            Else
                Node.InnerText = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the nodes that match XPath, or their text when ReturnNodes is False.
    ''' </summary>
    Public Function List(ByVal XPath As String, ByVal ReturnNodes As Boolean) As ArrayList
        Dim Result As New ArrayList
        For Each Node As Xml.XmlNode In _Document.SelectNodes(XPath)
            If ReturnNodes Then
                Result.Add(Node)
            Else
                Result.Add(Node.InnerText)
            End If
        Next
        Return Result
    End Function

    Public Sub Save()
        If _Type = XML_TYPE.FILE Then
            _Document.Save(_Path)
        End If
    End Sub

End Class
