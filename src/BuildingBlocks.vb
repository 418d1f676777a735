' XML binding classes of the building blocks: the AudioFiles list (v02) that GetFiles returns, and
' the job (v01) that AddFiles saves, <AudioFiles Key="..."><AudioFiles><AudioFile>...</AudioFiles></AudioFiles>.
Namespace solraTra.Medical_Surgery_OperativeNote_Test01_BuildingBlocks_AudioFiles.v02

    Public Class xAudioFilesAudioFiles
        Inherits xRoot

        Public Sub New()
            MyBase.New("AudioFiles")
        End Sub

        Public ReadOnly Property eAudioFileCol As xCollection(Of xAudioFilesAudioFile)
            Get
                Return New xCollection(Of xAudioFilesAudioFile)(xmlNode, "AudioFile")
            End Get
        End Property

    End Class

    ''' <summary>
    ''' One audio file: its ID, the file itself as base64 text, and the DocumentKey it belongs to.
    ''' </summary>
    Public Class xAudioFilesAudioFile
        Inherits xElementWrapper

        Public ReadOnly Property eID As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("ID")
            End Get
        End Property

        Public ReadOnly Property eFile As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("File")
            End Get
        End Property

        Public ReadOnly Property eDocumentKey As xElementWrapper
            Get
                Return Child(Of xElementWrapper)("DocumentKey")
            End Get
        End Property

    End Class

End Namespace

Namespace solraTra.Medical_Surgery_OperativeNote_Test01_BuildingBlocks_Job.v01

    Public Class xJobJob
        Inherits xRoot

        Public Sub New()
            MyBase.New("Job")
        End Sub

        Public ReadOnly Property eAudioFiles As xJobAudioFiles
            Get
                Return Child(Of xJobAudioFiles)("AudioFiles")
            End Get
        End Property

    End Class

    Public Class xJobAudioFiles
        Inherits xElementWrapper

        Public ReadOnly Property eAudioFileCol As xCollection(Of xAudioFilesAudioFile)
            Get
                Return New xCollection(Of xAudioFilesAudioFile)(xmlNode, "AudioFile")
            End Get
        End Property

    End Class

    ''' <summary>A job's audio file has the same fields as one of the AudioFiles list.</summary>
    Public Class xAudioFilesAudioFile
        Inherits solraTra.Medical_Surgery_OperativeNote_Test01_BuildingBlocks_AudioFiles.v02.xAudioFilesAudioFile
    End Class

End Namespace
