' Replacement of Microsoft's COM XML library (MSXML2), which can't be had here: only the members
' the add-on calls, handing the work on to System.Xml. The COM interfaces are plain classes here.
Imports System.Xml

Namespace MSXML2

    Public Class DOMDocument
        Private m_oDocument As New XmlDocument

        ' Returns False on bad XML, leaving the document empty.
        Public Function loadXML(ByVal bstrXML As String) As Boolean
            m_oDocument = New XmlDocument
            Try
                m_oDocument.LoadXml(bstrXML)
                Return True
            Catch ex As XmlException
                Return False
            End Try
        End Function

        Public ReadOnly Property xml As String
            Get
                Return m_oDocument.OuterXml
            End Get
        End Property

        ''' <summary>
        ''' Queries are always evaluated as XPath by System.Xml in this stub, unlike MSXML's
        ''' DOMDocument, whose default selection language is XSL Patterns until its
        ''' SelectionLanguage property is set to XPath.
        ''' </summary>
        Public Function selectNodes(ByVal queryString As String) As IXMLDOMNodeList
            Return New IXMLDOMNodeList(m_oDocument.SelectNodes(queryString))
        End Function

        Public Function selectSingleNode(ByVal queryString As String) As IXMLDOMNode
            Return IXMLDOMNode.Wrap(m_oDocument.SelectSingleNode(queryString))
        End Function
    End Class

    Public Class IXMLDOMNode
        Private ReadOnly m_oNode As XmlNode

        Private Sub New(ByVal oNode As XmlNode)
            m_oNode = oNode
        End Sub

        Friend Shared Function Wrap(ByVal oNode As XmlNode) As IXMLDOMNode
            If oNode Is Nothing Then Return Nothing
            Return New IXMLDOMNode(oNode)
        End Function

        ' A number or an enum is stored as its number, as CStr gives it.
        Public Property nodeValue As Object
            Get
                Return m_oNode.Value
            End Get
            Set(ByVal value As Object)
                m_oNode.Value = CStr(value)
            End Set
        End Property

        Public ReadOnly Property attributes As IXMLDOMNamedNodeMap
            Get
                If m_oNode.Attributes Is Nothing Then Return Nothing
                Return New IXMLDOMNamedNodeMap(m_oNode.Attributes)
            End Get
        End Property

        Public ReadOnly Property lastChild As IXMLDOMNode
            Get
                Return Wrap(m_oNode.LastChild)
            End Get
        End Property
    End Class

    Public Class IXMLDOMNodeList
        Private ReadOnly m_oList As XmlNodeList

        Friend Sub New(ByVal oList As XmlNodeList)
            m_oList = oList
        End Sub

        Public ReadOnly Property length As Integer
            Get
                Return m_oList.Count
            End Get
        End Property

        Public Function item(ByVal index As Integer) As IXMLDOMNode
            Return IXMLDOMNode.Wrap(m_oList.Item(index))
        End Function
    End Class

    Public Class IXMLDOMNamedNodeMap
        Private ReadOnly m_oMap As XmlNamedNodeMap

        Friend Sub New(ByVal oMap As XmlNamedNodeMap)
            m_oMap = oMap
        End Sub

        Public Function getNamedItem(ByVal name As String) As IXMLDOMNode
            Return IXMLDOMNode.Wrap(m_oMap.GetNamedItem(name))
        End Function
    End Class

End Namespace
