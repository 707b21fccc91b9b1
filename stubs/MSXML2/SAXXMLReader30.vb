' Stand-in for MSXML2's SAX reader (SAXXMLReader30 and the VB SAX interfaces) on System.Xml's XmlReader.
' parse reports the document to the content handler in document order; text, CDATA and whitespace go to characters.
Imports System.Xml

Namespace MSXML2

    Public Interface IVBSAXContentHandler
        WriteOnly Property documentLocator As IVBSAXLocator
        Sub startDocument()
        Sub endDocument()
        Sub startPrefixMapping(ByRef strPrefix As String, ByRef strURI As String)
        Sub endPrefixMapping(ByRef strPrefix As String)
        Sub startElement(ByRef strNamespaceURI As String, ByRef strLocalName As String, ByRef strQName As String, ByVal oAttributes As IVBSAXAttributes)
        Sub endElement(ByRef strNamespaceURI As String, ByRef strLocalName As String, ByRef strQName As String)
        Sub characters(ByRef strChars As String)
        Sub ignorableWhitespace(ByRef strChars As String)
        Sub processingInstruction(ByRef strTarget As String, ByRef strData As String)
        Sub skippedEntity(ByRef strName As String)
    End Interface

    Public Interface IVBSAXLocator
        ReadOnly Property lineNumber As Integer
        ReadOnly Property columnNumber As Integer
    End Interface

    Public Interface IVBSAXAttributes
        ReadOnly Property length As Integer
        Function getQName(nIndex As Integer) As String
        Function getValue(nIndex As Integer) As String
    End Interface

    Public Interface IMXReaderControl
        Sub abort()
    End Interface

    Public Class SAXXMLReader30
        Implements IMXReaderControl, IVBSAXLocator
        Public Property contentHandler As IVBSAXContentHandler
        Private reader As XmlReader
        Private aborted As Boolean

        Public Sub parse(xml As String)
            Dim h = contentHandler
            aborted = False
            Dim settings As New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Ignore, .XmlResolver = Nothing}
            reader = XmlReader.Create(New IO.StringReader(xml), settings)
            Try
                If h IsNot Nothing Then h.documentLocator = Me : h.startDocument()
                While Not aborted AndAlso reader.Read()
                    If h Is Nothing Then Continue While
                    Dim uri = reader.NamespaceURI, local = reader.LocalName, qname = reader.Name, value = reader.Value
                    Select Case reader.NodeType
                        Case XmlNodeType.Element
                            Dim empty = reader.IsEmptyElement
                            ' This stub never calls startPrefixMapping or endPrefixMapping, and
                            ' xmlns declarations stay among the attributes passed here. With its
                            ' default namespace settings, MSXML reports those declarations through
                            ' the prefix-mapping calls and leaves them out of the attributes.
                            h.startElement(uri, local, qname, New SAXAttributes(reader))
                            If empty Then h.endElement(uri, local, qname)
                        Case XmlNodeType.EndElement
                            h.endElement(uri, local, qname)
                        Case XmlNodeType.Text, XmlNodeType.CDATA, XmlNodeType.Whitespace, XmlNodeType.SignificantWhitespace
                            h.characters(value)
                        Case XmlNodeType.ProcessingInstruction
                            h.processingInstruction(qname, value)
                    End Select
                End While
                If h IsNot Nothing AndAlso Not aborted Then h.endDocument()
            Finally
                reader.Dispose()
                reader = Nothing
            End Try
        End Sub

        Public Sub abort() Implements IMXReaderControl.abort
            aborted = True
        End Sub

        Private ReadOnly Property lineNumber As Integer Implements IVBSAXLocator.lineNumber
            Get
                Return If(reader Is Nothing, 0, DirectCast(reader, IXmlLineInfo).LineNumber)
            End Get
        End Property

        Private ReadOnly Property columnNumber As Integer Implements IVBSAXLocator.columnNumber
            Get
                Return If(reader Is Nothing, 0, DirectCast(reader, IXmlLineInfo).LinePosition)
            End Get
        End Property
    End Class

    ' The attributes of one start tag, copied before the reader moves on.
    Friend Class SAXAttributes
        Implements IVBSAXAttributes
        Private ReadOnly names As New List(Of String), values As New List(Of String)

        Friend Sub New(r As XmlReader)
            While r.MoveToNextAttribute()
                names.Add(r.Name) : values.Add(r.Value)
            End While
            r.MoveToElement()
        End Sub

        Public ReadOnly Property length As Integer Implements IVBSAXAttributes.length
            Get
                Return names.Count
            End Get
        End Property

        Public Function getQName(nIndex As Integer) As String Implements IVBSAXAttributes.getQName
            Return names(nIndex)
        End Function

        Public Function getValue(nIndex As Integer) As String Implements IVBSAXAttributes.getValue
            Return values(nIndex)
        End Function
    End Class

End Namespace
