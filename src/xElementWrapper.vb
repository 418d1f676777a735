Namespace solraTra

    ''' <summary>
    ''' Shared base of the XML binding classes: a typed wrapper around one element. Child properties
    ''' of the classes built on it return the wrapper of the named child element, creating that
    ''' element when it is missing.
    ''' </summary>
    Public Class xElementWrapper

        Public xmlNode As XmlNode

        Protected Function Child(Of T As {xElementWrapper, New})(ByVal strName As String) As T
            Dim oNode As XmlNode = xmlNode.SelectSingleNode(strName)
            If oNode Is Nothing Then oNode = xmlNode.AppendChild(xmlNode.OwnerDocument.CreateElement(strName))
            Return New T With {.xmlNode = oNode}
        End Function

        Protected Property Attribute(ByVal strName As String) As String
            Get
                Return CType(xmlNode, XmlElement).GetAttribute(strName)
            End Get
            Set(ByVal value As String)
                CType(xmlNode, XmlElement).SetAttribute(strName, value)
            End Set
        End Property

        Public Property vString As String
            Get
                Return xmlNode.InnerText
            End Get
            Set(ByVal value As String)
                xmlNode.InnerText = value
            End Set
        End Property

        Public Property vDate As String
            Get
                Return vString
            End Get
            Set(ByVal value As String)
                vString = value
            End Set
        End Property

        Public Property vInteger As String
            Get
                Return vString
            End Get
            Set(ByVal value As String)
                vString = value
            End Set
        End Property

        Public Property vPositiveInteger As String
            Get
                Return vString
            End Get
            Set(ByVal value As String)
                vString = value
            End Set
        End Property

        Public Property vEnumeration As String
            Get
                Return vString
            End Get
            Set(ByVal value As String)
                vString = value
            End Set
        End Property

        ''' <summary>The element itself, for an element whose content is any XML.</summary>
        Public ReadOnly Property AnyXMLNode As XmlNode
            Get
                Return xmlNode
            End Get
        End Property

        ''' <summary>Replaces the element's content with the XML in the string.</summary>
        Public WriteOnly Property AnyXMLString As String
            Set(ByVal value As String)
                xmlNode.InnerXml = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' A wrapper of a document's root element: loads, validates, saves and hands out the document.
    ''' </summary>
    Public Class xRoot
        Inherits xElementWrapper

        Public Sub New(ByVal strRootName As String)
            Dim oDocument As New XmlDocument
            xmlNode = oDocument.AppendChild(oDocument.CreateElement(strRootName))
        End Sub

        Public Function LoadXML(ByVal strXML As String, ByVal blnRaiseError As Boolean) As Boolean
            Try
                Dim oDocument As New XmlDocument
                oDocument.LoadXml(strXML)
                xmlNode = oDocument.DocumentElement
                Return True
            Catch ex As XmlException When Not blnRaiseError
                Return False
            End Try
        End Function

        ''' <summary>Returns Nothing when the document is valid against the schema file, else the first error.</summary>
        Public Function Validate(ByVal strSchemaPath As String, ByVal blnRaiseError As Boolean) As XmlSchemaException
            Dim oDocument As XmlDocument = GetXmlDOM()
            Dim oError As XmlSchemaException = Nothing
            oDocument.Schemas = New XmlSchemaSet
            oDocument.Schemas.Add(Nothing, strSchemaPath)
            oDocument.Validate(Sub(sender, e)
                                   If oError Is Nothing Then oError = e.Exception
                               End Sub)
            If blnRaiseError AndAlso oError IsNot Nothing Then Throw oError
            Return oError
        End Function

        Public Sub Save(ByVal strPath As String)
            GetXmlDOM.Save(strPath)
        End Sub

        Public Function GetXmlDOM() As XmlDocument
            Return xmlNode.OwnerDocument
        End Function

    End Class

    ''' <summary>
    ''' The repeated child elements of one name under a parent element.
    ''' </summary>
    Public Class xCollection(Of T As {xElementWrapper, New})
        Implements IEnumerable

        Private ReadOnly m_oParent As XmlNode
        Private ReadOnly m_strItemName As String

        Public Sub New(ByVal oParent As XmlNode, ByVal strItemName As String)
            m_oParent = oParent
            m_strItemName = strItemName
        End Sub

        Private Function Items() As List(Of T)
            Dim lstItems As New List(Of T)
            For Each oNode As XmlNode In m_oParent.SelectNodes(m_strItemName)
                lstItems.Add(New T With {.xmlNode = oNode})
            Next
            Return lstItems
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator
        End Function

        ''' <summary>Appends a new item element under the parent and returns the item wrapping it.</summary>
        Public Function AddObject(ByVal oItem As T, ByVal strKey As String) As T
            oItem.xmlNode = m_oParent.AppendChild(m_oParent.OwnerDocument.CreateElement(m_strItemName))
            Return oItem
        End Function

    End Class

End Namespace
