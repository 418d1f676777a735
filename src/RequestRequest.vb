' XML binding classes of the request document (Request.xsd): Request/Audio holding one of
' AddFile, AddFiles, GetFile or GetFiles.
Namespace solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_RequestRequest

    ''' <summary>
    ''' The constructor starts a new document whose root is Request. Loading a received request
    ''' through the inherited LoadXML replaces that document with the parsed one.
    ''' </summary>
    Public Class xRequestRequest
        Inherits xRoot

        Public Sub New()
            MyBase.New("Request")
        End Sub

        Public ReadOnly Property eAudio As xRequestAudio
            Get
                Return Child(Of xRequestAudio)("Audio")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Each getter goes through Child, which appends the named element when it is missing. Reading
    ''' eAddFile only to check for it therefore adds an empty AddFile element and always yields a
    ''' wrapper, never Nothing.
    ''' </summary>
    Public Class xRequestAudio
        Inherits xElementWrapper

        Public ReadOnly Property eAddFile As xRequestMethod
            Get
                Return Child(Of xRequestMethod)("AddFile")
            End Get
        End Property

        Public ReadOnly Property eAddFiles As xRequestMethod
            Get
                Return Child(Of xRequestMethod)("AddFiles")
            End Get
        End Property

        Public ReadOnly Property eGetFile As xRequestMethod
            Get
                Return Child(Of xRequestMethod)("GetFile")
            End Get
        End Property

        Public ReadOnly Property eGetFiles As xRequestMethod
            Get
                Return Child(Of xRequestMethod)("GetFiles")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The fields of the four methods' requests; Request.xsd says which field each method takes.
    ''' </summary>
    Public Class xRequestMethod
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
        ''' This getter is typed as xRequestAudioFiles, unlike the plain fields, so that the Key
        ''' attribute can be read. The inner AudioFiles list stays as raw XML under this node.
        ''' </summary>
        Public ReadOnly Property eAudioFiles As xRequestAudioFiles
            Get
                Return Child(Of xRequestAudioFiles)("AudioFiles")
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

    End Class

    Public Class xRequestAudioFiles
        Inherits xElementWrapper

        ''' <summary>
        ''' XmlElement.GetAttribute gives an empty string when Key is absent, so a missing key does
        ''' not throw here. The tests show the saved job file taking this key as its name.
        ''' </summary>
        Public ReadOnly Property aKey As String
            Get
                Return Attribute("Key")
            End Get
        End Property

    End Class

End Namespace
