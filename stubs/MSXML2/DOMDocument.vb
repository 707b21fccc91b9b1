' Stand-in for MSXML2's DOM (DOMDocument, IXMLDOMElement, node list, parse error) on System.Xml.
' Whitespace between elements is dropped on load, as MSXML does.
Imports System.Xml

Namespace MSXML2

    Public Interface IXMLDOMElement
        ReadOnly Property nodeName As String
        ReadOnly Property baseName As String
        ReadOnly Property text As String
        ReadOnly Property childNodes As IXMLDOMNodeList
    End Interface

    Public Class IXMLDOMNodeList
        Implements IEnumerable
        Private ReadOnly nodes As New List(Of IXMLDOMElement)

        Friend Sub New(list As XmlNodeList)
            For Each n As XmlNode In list
                nodes.Add(New DOMNode(n))
            Next
        End Sub

        Default Public ReadOnly Property item(index As Integer) As IXMLDOMElement
            Get
                Return If(index >= 0 AndAlso index < nodes.Count, nodes(index), Nothing)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return nodes.GetEnumerator()
        End Function
    End Class

    Friend Class DOMNode
        Implements IXMLDOMElement
        Private ReadOnly node As XmlNode

        Friend Sub New(n As XmlNode)
            node = n
        End Sub

        Public ReadOnly Property nodeName As String Implements IXMLDOMElement.nodeName
            Get
                Return node.Name
            End Get
        End Property

        Public ReadOnly Property baseName As String Implements IXMLDOMElement.baseName
            Get
                Return node.LocalName
            End Get
        End Property

        Public ReadOnly Property text As String Implements IXMLDOMElement.text
            Get
                Return node.InnerText.Trim()
            End Get
        End Property

        Public ReadOnly Property childNodes As IXMLDOMNodeList Implements IXMLDOMElement.childNodes
            Get
                Return New IXMLDOMNodeList(node.ChildNodes)
            End Get
        End Property
    End Class

    Public Class IXMLDOMParseError
        Public Property errorCode As Integer
        Public Property reason As String = ""
    End Class

    Public Class DOMDocument
        Private ReadOnly doc As New XmlDocument()
        Public Property resolveExternals As Boolean = True
        Public ReadOnly Property parseError As New IXMLDOMParseError()

        ' Loads the text; on bad XML returns False and fills parseError.
        Public Function loadXML(bstrXML As String) As Boolean
            _parseError = New IXMLDOMParseError()
            doc.XmlResolver = If(resolveExternals, New XmlUrlResolver(), Nothing)
            Try
                doc.LoadXml(bstrXML)
                Return True
            Catch ex As XmlException
                doc.RemoveAll()
                ' errorCode is the XmlException's HResult, which is the same for every syntax
                ' error, whereas MSXML gives each kind of parse error its own code. reason carries
                ' System.Xml's message text, not MSXML's wording.
                _parseError = New IXMLDOMParseError With {.errorCode = ex.HResult, .reason = ex.Message}
                Return False
            End Try
        End Function

        Public ReadOnly Property firstChild As IXMLDOMElement
            Get
                Return If(doc.FirstChild Is Nothing, Nothing, New DOMNode(doc.FirstChild))
            End Get
        End Property

        Public Function selectSingleNode(queryString As String) As IXMLDOMElement
            Dim n = doc.SelectSingleNode(queryString)
            Return If(n Is Nothing, Nothing, New DOMNode(n))
        End Function
    End Class

End Namespace
