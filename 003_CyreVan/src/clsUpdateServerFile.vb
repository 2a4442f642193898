Imports System.Xml
Imports System.IO
''' <summary>
''' Keeps update-server settings as an XML document read from updateserver.dat in the startup
''' folder, and exposes the ServerAddress setting under the Settings element.
''' </summary>
Public Class clsUpdateServerFile
    ''' <summary>
    ''' Stays Nothing until Read gets as far as creating a document; the lookups then end in their
    ''' exception handlers and return defaults.
    ''' </summary>
    Private xmlDoc As XmlDocument

#Region "Public Properties"

    Public Property strServerAddress() As String

        Get
            ' Returns an empty string when no Settings/ServerAddress element is found, or when the
            ' lookup fails.
            Return GetStrValue("Settings", "ServerAddress", "")
        End Get

        Set(ByVal Value As String)
            ' Updates the element's text if it exists, otherwise appends it under Settings; the
            ' change is made in the loaded document.
            SetValue("Settings", "ServerAddress", Value)
        End Set

    End Property

#End Region

    Public Sub New()
        ' Loads the file on construction, so a new instance already reflects updateserver.dat.
        Read()
    End Sub

#Region "Public Methods"

    ''' <summary>
    ''' Returns 0 on success and -1 on any failure, such as a missing file or malformed XML; if
    ''' LoadXml fails, xmlDoc is left as a new empty document.
    ''' </summary>
    Public Function Read() As Integer
        On Error GoTo exceptionerror

        Dim strFileName As String
        Dim fs As FileStream
        Dim reader As StreamReader
        Dim strXMLData As String

        strFileName = Application.StartupPath

        strFileName = strFileName & "\updateserver.dat"

        ' FileShare.None opens the file exclusively, so if another process holds it open, Read
        ' returns -1.
        fs = New FileStream(strFileName, FileMode.Open, FileAccess.Read, FileShare.None)
        reader = New StreamReader(fs, System.Text.Encoding.ASCII)

        ' Only the first line is read, so the whole XML must sit on one ASCII line; any further
        ' lines are ignored.
        strXMLData = reader.ReadLine

        reader.Close()
        fs.Close()

        xmlDoc = New System.Xml.XmlDocument
        xmlDoc.LoadXml(strXMLData)

        Return 0

exceptionerror:
        Return -1

    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Paths use the descendant axis, so "Settings" and "ServerAddress" become
    ''' "//Settings//ServerAddress" and match the first such element at any depth.
    ''' </summary>
    Private Function GetStrValue(ByVal strSection As String, ByVal element As String, ByVal strDefaultValue As String) As String
        Dim node As XmlNode
        Dim strNodeValue As String

        Try

            ' A missing section is created empty under the first "xml" element; if there is no
            ' such element, AppendChild throws and the default is returned.
            If (Not IsNode(xmlDoc, "//" & strSection)) Then
                node = xmlDoc.SelectSingleNode("//xml")
                AddNodeAndText(xmlDoc, node, strSection, "")
            End If

            If (Not IsNode(xmlDoc, "//" & strSection & "//" & element)) Then
                Return strDefaultValue
            Else
                strNodeValue = "//" & strSection & "//" & element
                Return GetNodeValue(xmlDoc, strNodeValue)
            End If
        Catch ex As Exception
            Return strDefaultValue
        End Try

    End Function

    ''' <summary>
    ''' If the section is absent, node is Nothing, AppendChild throws, and the exception is
    ''' swallowed, so the value is not stored.
    ''' </summary>
    Private Function SetValue(ByVal section As String, ByVal element As String, ByVal strValue As String) As Integer
        Try
            Dim node As XmlNode

            node = xmlDoc.SelectSingleNode("//" & section)

            Dim elementNode As XmlNode = xmlDoc.SelectSingleNode("//" & section & "//" & element)

            If Not elementNode Is Nothing Then
                SetNodeValue(xmlDoc, "//" & section & "//" & element, strValue)
            Else
                AddNodeAndText(xmlDoc, node, element, strValue)
            End If
        Catch ex As Exception
        End Try

    End Function
    ''' <summary>
    ''' InnerText joins the text of all descendants; an unmatched or invalid path yields an empty
    ''' string.
    ''' </summary>
    Public Function GetNodeValue(ByVal doc As XmlDocument, _
    ByVal node As String) As String
        Dim n As XmlNode
        Dim s As String = ""
        Dim strResult As String = ""
        On Error GoTo err
        n = doc.SelectSingleNode(node)
        If n Is Nothing Then
            Return strResult
        End If
        s = n.InnerText
        Return s
err:
        Return s
    End Function
    ''' <summary>
    ''' Resolves the path relative to the given node rather than the whole document.
    ''' </summary>
    Public Function GetNodeValue(ByVal node As XmlNode, ByVal nodename As String) As String
        Dim n As XmlNode
        Dim s As String = ""
        On Error GoTo err
        n = node.SelectSingleNode(nodename)
        If n Is Nothing Then Return ""
        s = n.InnerText
        Return s
err:
        Return s
    End Function

    ''' <summary>
    ''' Setting InnerText replaces any existing child nodes with a single text node; returns False
    ''' when nothing matches.
    ''' </summary>
    Public Function SetNodeValue(ByVal doc As XmlDocument, ByVal nodename As String, _
                                 ByVal nodeValue As String) As Boolean
        Dim n As XmlNode
        n = doc.SelectSingleNode(nodename)
        If n Is Nothing Then Return False
        n.InnerText = nodeValue
        Return True
    End Function
    ''' <summary>
    ''' An invalid XPath or a Nothing document is reported as False rather than raised.
    ''' </summary>
    Function IsNode(ByVal doc As XmlDocument, ByVal node As String) As Boolean
        Dim n As XmlNode
        On Error GoTo err
        n = doc.SelectSingleNode(node)
        If n Is Nothing Then Return False
        Return True
err:
        Return False

    End Function

    ''' <summary>
    ''' Creates the element and then its text child; an empty value still adds an empty text node.
    ''' </summary>
    Sub AddNodeAndText(ByVal doc As XmlDocument, ByVal [root] As XmlNode, ByVal name As String, ByVal value As String)

        Dim n As XmlNode = AddNode(doc, [root], name)
        AddTextElement(doc, n, value)

    End Sub

    Function AddNode(ByVal doc As XmlDocument, ByVal [root] As XmlNode, ByVal name As String) As XmlNode
        Dim node As XmlNode
        ' The empty namespace URI creates the element without a namespace.
        node = doc.CreateNode(XmlNodeType.Element, name, "")
        [root].AppendChild(node)
        Return node
    End Function

    Function AddTextElement(ByVal doc As XmlDocument, ByVal [root] As XmlNode, ByVal textValue As String) As XmlText
        Dim n As XmlText = doc.CreateTextNode(textValue)
        [root].AppendChild(n)
        Return n

    End Function

#End Region

End Class
