''' <summary>
''' Tests AddFiles and GetFiles of wAudio in the Live run mode against folders under Run. AddFiles
''' must save the job and each audio file under InboxRemote/&lt;DocumentKey&gt;, and must refuse
''' keys or IDs that lead outside it. GetFiles must return everything in OutboxRemote as base64,
''' move it into OutboxRemoteArchive with its subfolders, and delete old archive files. Each test
''' calls EmptyRunFolder before it lays out its own files and sends its request.
''' </summary>
Public Class CoreAudioTests

    ''' <summary>
    ''' The element has no DocumentKey child. The bytes go in as base64, so {1, 2, 3} becomes "AQID"
    ''' in the File element.
    ''' </summary>
    Private Shared Function AudioFile(ByVal strID As String, ByVal arrBytes() As Byte) As String
        Return "<AudioFile><ID>" & strID & "</ID><File>" & Convert.ToBase64String(arrBytes) & "</File></AudioFile>"
    End Function

    ''' <summary>
    ''' The audio files are wrapped in the nested AudioFiles Key="job1"/AudioFiles shape, so every
    ''' job these tests save is named job1.
    ''' </summary>
    Private Shared Function AddFilesLive(ByVal strDocumentKey As String, ByVal strAudioFiles As String) As XmlDocument
        Return New wAudio().AddFiles(Request("AddFiles", "<DocumentKey>" & strDocumentKey & "</DocumentKey><AudioFiles Key=""job1""><AudioFiles>" &
                                                         strAudioFiles & "</AudioFiles></AudioFiles><RunMode>Live</RunMode>"))
    End Function

    <Fact>
    Public Sub AddFiles_saves_the_job_and_its_audio_files_in_the_inbox()
        EmptyRunFolder()

        Dim oResponse As XmlDocument = AddFilesLive("DOC-5", AudioFile("a1", {1, 2, 3}) & AudioFile("a2", {4, 5}))

        Assert.Equal("", Field(oResponse, "AddFiles", "ErrorStatus"))
        Dim strFolder As String = Path.Combine("Run", "InboxRemote", "DOC-5")
        Dim oJob As New XmlDocument
        ' The job file is named after the Key attribute, with no extension, and sits in the
        ' DocumentKey folder. Each audio file beside it is named after its ID with ".wav" added.
        oJob.Load(Path.Combine(strFolder, "job1"))
        Assert.Equal("job1", oJob.DocumentElement.GetAttribute("Key"))
        Assert.Equal(2, oJob.SelectNodes("/AudioFiles/AudioFiles/AudioFile").Count)
        Assert.Equal(New Byte() {1, 2, 3}, File.ReadAllBytes(Path.Combine(strFolder, "a1.wav")))
        Assert.Equal(New Byte() {4, 5}, File.ReadAllBytes(Path.Combine(strFolder, "a2.wav")))
    End Sub

    ''' <summary>
    ''' Both cases would resolve outside the inbox. Run/InboxRemote/.. is Run, so job1 would land at
    ''' Run/job1. Under Run/InboxRemote/DOC-6, the ID ../../escaped climbs back to Run/escaped.wav.
    ''' Status 99, with neither file present, shows the save was refused.
    ''' </summary>
    <Theory>
    <InlineData("..", "a1")>
    <InlineData("DOC-6", "../../escaped")>
    Public Sub AddFiles_refuses_a_path_as_DocumentKey_or_ID(ByVal strDocumentKey As String, ByVal strID As String)
        EmptyRunFolder()

        Dim oResponse As XmlDocument = AddFilesLive(strDocumentKey, AudioFile(strID, {1}))

        Assert.Equal("99", Field(oResponse, "AddFiles", "ErrorStatus"))
        Assert.False(File.Exists(Path.Combine("Run", "job1")))
        Assert.False(File.Exists(Path.Combine("Run", "escaped.wav")))
    End Sub

    <Fact>
    Public Sub AddFiles_gives_99_for_bad_base64()
        EmptyRunFolder()

        ' "not base64!" makes Convert.FromBase64String throw, and the message names the failing
        ' step.
        Dim oResponse As XmlDocument = New wAudio().AddFiles(Request("AddFiles",
            "<DocumentKey>DOC-7</DocumentKey><AudioFiles Key=""job1""><AudioFiles><AudioFile><ID>a1</ID><File>not base64!</File></AudioFile></AudioFiles></AudioFiles><RunMode>Live</RunMode>"))

        Assert.Equal("99", Field(oResponse, "AddFiles", "ErrorStatus"))
        Assert.StartsWith("Error in SaveBase64AsAudioFile.", Field(oResponse, "AddFiles", "ErrorMessage"))
    End Sub

    <Fact>
    Public Sub GetFiles_returns_the_outbox_files_moves_them_and_cleans_the_archive()
        EmptyRunFolder()
        Directory.CreateDirectory(Path.Combine("Run", "OutboxRemote", "DOC-8"))
        File.WriteAllBytes(Path.Combine("Run", "OutboxRemote", "DOC-8", "b1.wav"), {7, 8})
        File.WriteAllBytes(Path.Combine("Run", "OutboxRemote", "b2.wav"), {9})
        Directory.CreateDirectory(Path.Combine("Run", "OutboxRemoteArchive"))
        ' The old file is 31 days old and the recent one 29, so the cleanup cutoff the test
        ' expects lies between those two ages.
        Dim strOld As String = Path.Combine("Run", "OutboxRemoteArchive", "old.wav")
        Dim strRecent As String = Path.Combine("Run", "OutboxRemoteArchive", "recent.wav")
        File.WriteAllBytes(strOld, {1})
        File.SetLastWriteTime(strOld, Date.Now.AddDays(-31))
        File.WriteAllBytes(strRecent, {1})
        File.SetLastWriteTime(strRecent, Date.Now.AddDays(-29))

        Dim oResponse As XmlDocument = New wAudio().GetFiles(Request("GetFiles", "<DocumentKey>DOC-8</DocumentKey><RunMode>Live</RunMode>"))

        Assert.Equal("", Field(oResponse, "GetFiles", "ErrorStatus"))
        ' b1 sits in the DOC-8 subfolder, so its DocumentKey is that folder's name. b2 sits at the
        ' outbox root and gets no DocumentKey.
        Assert.Equal(Convert.ToBase64String({7, 8}), Field(oResponse, "GetFiles", "AudioFiles/AudioFiles/AudioFile[ID='b1']/File"))
        Assert.Equal("DOC-8", Field(oResponse, "GetFiles", "AudioFiles/AudioFiles/AudioFile[ID='b1']/DocumentKey"))
        Assert.Equal(Convert.ToBase64String({9}), Field(oResponse, "GetFiles", "AudioFiles/AudioFiles/AudioFile[ID='b2']/File"))
        ' The outbox must be empty afterwards, and each file must reappear in the archive under
        ' the same relative folder.
        Assert.Empty(Directory.GetFiles(Path.Combine("Run", "OutboxRemote"), "*", SearchOption.AllDirectories))
        Assert.True(File.Exists(Path.Combine("Run", "OutboxRemoteArchive", "DOC-8", "b1.wav")))
        Assert.True(File.Exists(Path.Combine("Run", "OutboxRemoteArchive", "b2.wav")))
        Assert.False(File.Exists(strOld))
        Assert.True(File.Exists(strRecent))
    End Sub

    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub GetFiles_gives_88_when_the_outbox_gives_nothing(ByVal blnOutboxExists As Boolean)
        EmptyRunFolder()
        ' Both an empty outbox and a missing one must end in status 88 with the EmptyResult text.
        If blnOutboxExists Then Directory.CreateDirectory(Path.Combine("Run", "OutboxRemote"))

        Dim oResponse As XmlDocument = New wAudio().GetFiles(Request("GetFiles", "<DocumentKey>DOC-9</DocumentKey><RunMode>Live</RunMode>"))

        Assert.Equal("88", Field(oResponse, "GetFiles", "ErrorStatus"))
        Assert.Equal("Server produced empty value for AudioFiles.", Field(oResponse, "GetFiles", "AudioFiles/EmptyResult"))
    End Sub

End Class
