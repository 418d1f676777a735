' XML binding classes of the response document (Response.xsd): Response/Audio holding one of
' AddFile, AddFiles, GetFile or GetFiles, and the query seeds that CCommon turns into SQL.
Namespace solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse

    ''' <summary>
    ''' The only member matches the "utf-16" that the xmlDeclaration setter always writes, whatever
    ''' value it is given.
    ''' </summary>
    Public Enum xmlEncodingFormat
        eUTF16
    End Enum

    Public Enum xmlOutputFormat
        eAttribute
    End Enum

    ''' <summary>
    ''' Child appends a missing element on first read. The order in which a caller first touches
    ''' these properties therefore becomes the element order in the output, which matters when the
    ''' document is checked with Validate against a schema that fixes a sequence.
    ''' </summary>
    Public Class xResponseResponse
        Inherits xRoot

        Public Sub New()
            MyBase.New("Response")
        End Sub

        ''' <summary>Gives the document an XML declaration with this encoding.</summary>
        Public WriteOnly Property xmlDeclaration As xmlEncodingFormat
            Set(ByVal value As xmlEncodingFormat)
                Dim oDocument As XmlDocument = GetXmlDOM()
                ' The constructor or LoadXML always leaves a root element in place, so
                ' InsertBefore has a node to go before, and the declaration ends up ahead of it.
                oDocument.InsertBefore(oDocument.CreateXmlDeclaration("1.0", "utf-16", Nothing), oDocument.DocumentElement)
            End Set
        End Property

        ''' <summary>Attributes are written as XML attributes.</summary>
        Public Property OutputXML As xmlOutputFormat

        Public ReadOnly Property eAudio As xResponseAudio
            Get
                Return Child(Of xResponseAudio)("Audio")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' As with the request, reading a method getter creates that element. A GetFiles reply that
    ''' also reads eAddFile would carry an empty AddFile element beside GetFiles.
    ''' </summary>
    Public Class xResponseAudio
        Inherits xElementWrapper

        Public ReadOnly Property eAddFile As xResponseMethod
            Get
                Return Child(Of xResponseMethod)("AddFile")
            End Get
        End Property

        Public ReadOnly Property eAddFiles As xResponseMethod
            Get
                Return Child(Of xResponseMethod)("AddFiles")
            End Get
        End Property

        Public ReadOnly Property eGetFile As xResponseMethod
            Get
                Return Child(Of xResponseMethod)("GetFile")
            End Get
        End Property

        Public ReadOnly Property eGetFiles As xResponseMethod
            Get
                Return Child(Of xResponseMethod)("GetFiles")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The fields of the four methods' responses; Response.xsd says which field each method gives.
    ''' </summary>
    Public Class xResponseMethod
        Inherits xElementWrapper

        Public ReadOnly Property eDocumentKey As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("DocumentKey")
            End Get
        End Property

        Public ReadOnly Property ePatientName As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("PatientName")
            End Get
        End Property

        Public ReadOnly Property eMedicalRecordsNumber As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("MedicalRecordsNumber")
            End Get
        End Property

        Public ReadOnly Property eFileKey As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("FileKey")
            End Get
        End Property

        Public ReadOnly Property eFile As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("File")
            End Get
        End Property

        ''' <summary>
        ''' The type is untyped, unlike the request's. Its content is set as raw XML through
        ''' AnyXMLString or AnyXMLNode. The tests read AudioFiles/AudioFiles/AudioFile below it on
        ''' success and AudioFiles/EmptyResult when nothing was found.
        ''' </summary>
        Public ReadOnly Property eAudioFiles As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("AudioFiles")
            End Get
        End Property

        Public ReadOnly Property eAudioFilesNamespace As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("AudioFilesNamespace")
            End Get
        End Property

        Public ReadOnly Property eRunMode As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("RunMode")
            End Get
        End Property

        ''' <summary>
        ''' In the tests the status is empty on success, 99 when a save is refused or fails, and 88
        ''' when GetFiles finds no files. ErrorMessage carries the text, such as one starting "Error
        ''' in SaveBase64AsAudioFile.".
        ''' </summary>
        Public ReadOnly Property eErrorStatus As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("ErrorStatus")
            End Get
        End Property

        Public ReadOnly Property eErrorMessage As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("ErrorMessage")
            End Get
        End Property

        ''' <summary>
        ''' These are the paging and filter fields of a query answer, all nested under
        ''' Query/Response.
        ''' </summary>
        Public ReadOnly Property eQuery As xResponseQuery
            Get
                Return Child(Of xResponseQuery)("Query")
            End Get
        End Property

    End Class

    Public Class xResponseQuery
        Inherits xElementWrapper

        Public ReadOnly Property eResponse As xQueryResponse
            Get
                Return Child(Of xQueryResponse)("Response")
            End Get
        End Property

    End Class

    Public Class xQueryResponse
        Inherits xElementWrapper

        Public ReadOnly Property eBeginDate As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("BeginDate")
            End Get
        End Property

        Public ReadOnly Property eEndDate As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("EndDate")
            End Get
        End Property

        ''' <summary>
        ''' vInteger and vPositiveInteger only pass the element text through. Counts such as
        ''' GetRecords, Page or TotalRecords are stored and read as unparsed text, with no range
        ''' check.
        ''' </summary>
        Public ReadOnly Property eGetRecords As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("GetRecords")
            End Get
        End Property

        Public ReadOnly Property ePage As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("Page")
            End Get
        End Property

        Public ReadOnly Property eResultRecords As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("ResultRecords")
            End Get
        End Property

        Public ReadOnly Property eStart As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("Start")
            End Get
        End Property

        Public ReadOnly Property eTotalRecords As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("TotalRecords")
            End Get
        End Property

        Public ReadOnly Property eType As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("Type")
            End Get
        End Property

        Public ReadOnly Property eSeeds As xQuerySeeds
            Get
                Return Child(Of xQuerySeeds)("Seeds")
            End Get
        End Property

    End Class

    Public Class xQuerySeeds
        Inherits xElementWrapper

        ''' <summary>
        ''' Each read builds a new collection that selects the Seed children again. A seed added
        ''' with AddObject is therefore seen at once, and each Count call scans the node again.
        ''' </summary>
        Public ReadOnly Property eSeedCol As xCollection(Of xQuerySeed)
            Get
                Return New xCollection(Of xQuerySeed)(xmlNode, "Seed")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Each getter creates its operator element when missing. Reading all four to find which one a
    ''' seed uses leaves the seed holding all four.
    ''' </summary>
    Public Class xQuerySeed
        Inherits xElementWrapper

        Public ReadOnly Property eBeginsWith As xSeedBeginsWith
            Get
                Return Child(Of xSeedBeginsWith)("BeginsWith")
            End Get
        End Property

        Public ReadOnly Property eContains As xSeedContains
            Get
                Return Child(Of xSeedContains)("Contains")
            End Get
        End Property

        Public ReadOnly Property eDateRange As xSeedDateRange
            Get
                Return Child(Of xSeedDateRange)("DateRange")
            End Get
        End Property

        Public ReadOnly Property eExact As xSeedExact
            Get
                Return Child(Of xSeedExact)("Exact")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A seed's operator: the column Name, the Value, and the attributes Type ("not" negates) and
    ''' Conjunction (AND or OR, joining it to the next seed).
    ''' </summary>
    Public Class xSeedOperator
        Inherits xElementWrapper

        ''' <summary>
        ''' The getter yields an empty string when Type is absent. The setter adds the attribute or
        ''' overwrites it.
        ''' </summary>
        Public Property aType As String
            Get
                Return Attribute("Type")
            End Get
            Set(ByVal value As String)
                Attribute("Type") = value
            End Set
        End Property

        ''' <summary>
        ''' Per the summary, this value joins the seed to the next one. The last seed's conjunction
        ''' has no next seed to join.
        ''' </summary>
        Public Property aConjunction As String
            Get
                Return Attribute("Conjunction")
            End Get
            Set(ByVal value As String)
                Attribute("Conjunction") = value
            End Set
        End Property

        Public ReadOnly Property eName As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("Name")
            End Get
        End Property

        Public ReadOnly Property eValue As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("Value")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' These three subclasses add nothing to xSeedOperator. They differ only in type and in the
    ''' element name their getter on xQuerySeed uses.
    ''' </summary>
    Public Class xSeedBeginsWith
        Inherits xSeedOperator
    End Class

    Public Class xSeedContains
        Inherits xSeedOperator
    End Class

    Public Class xSeedExact
        Inherits xSeedOperator
    End Class

    ''' <summary>
    ''' Besides the inherited Name, Value, Type and Conjunction, a date range carries its two bounds
    ''' as separate child elements, each held as text.
    ''' </summary>
    Public Class xSeedDateRange
        Inherits xSeedOperator

        Public ReadOnly Property eBeginDate As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("BeginDate")
            End Get
        End Property

        Public ReadOnly Property eEndDate As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("EndDate")
            End Get
        End Property

    End Class

End Namespace
