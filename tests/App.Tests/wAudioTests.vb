''' <summary>
''' Calls wAudio's AddFile, AddFiles, GetFile and GetFiles web methods directly with requests built
''' by Request, and reads their answers with Field. The tests check that the keys and RunMode come
''' back and that an unrecognised run mode falls back to Test with a warning. They also check that a
''' schema breach becomes ErrorStatus 1 with its reason, and that a call leaves a day log plus saved
''' copies of its request and response under Run. Tests that read Run empty it first, and they rely
''' on test parallelization being off for the assembly, since all of them share that folder.
''' </summary>
Public Class wAudioTests

    <Fact>
    Public Sub AddFile_echoes_the_request_keys()
        Dim oResponse As XmlDocument = New wAudio().AddFile(Request("AddFile",
            "<DocumentKey>DOC-1</DocumentKey><PatientName>Jane Roe</PatientName><MedicalRecordsNumber>MRN-42</MedicalRecordsNumber><FileKey>F1</FileKey><RunMode>Test</RunMode>"))

        Assert.Equal("DOC-1", Field(oResponse, "AddFile", "DocumentKey"))
        Assert.Equal("Jane Roe", Field(oResponse, "AddFile", "PatientName"))
        Assert.Equal("MRN-42", Field(oResponse, "AddFile", "MedicalRecordsNumber"))
        Assert.Equal("F1", Field(oResponse, "AddFile", "FileKey"))
        Assert.Equal("Test", Field(oResponse, "AddFile", "RunMode"))
        Assert.Equal("", Field(oResponse, "AddFile", "ErrorStatus"))
        Assert.Equal("", Field(oResponse, "AddFile", "ErrorMessage"))
    End Sub

    <Fact>
    Public Sub An_unknown_run_mode_runs_as_Test_with_a_warning()
        ' "live" is not accepted while "Live" in the theory below is echoed, so matching is
        ' case-sensitive. The call still succeeds, with the warning in ErrorMessage.
        Dim oResponse As XmlDocument = New wAudio().AddFile(Request("AddFile", "<DocumentKey>DOC-1</DocumentKey><RunMode>live</RunMode>"))

        Assert.Equal("Test", Field(oResponse, "AddFile", "RunMode"))
        Assert.Equal("", Field(oResponse, "AddFile", "ErrorStatus"))
        Assert.StartsWith("Run Mode value submitted to the Server is live.", Field(oResponse, "AddFile", "ErrorMessage"))
    End Sub

    <Theory>
    <InlineData("GetFile", "Test")>
    <InlineData("GetFile", "Live")>
    <InlineData("AddFile", "Live")>
    <InlineData("AddFiles", "Test")>
    <InlineData("GetFiles", "Test")>
    Public Sub Each_method_echoes_the_request(ByVal strMethod As String, ByVal strRunMode As String)
        Dim oService As New wAudio()
        ' CallByName invokes the method named by the string at run time, so one theory covers all
        ' four methods.
        Dim oResponse As XmlDocument = CallByName(oService, strMethod, CallType.Method,
            Request(strMethod, "<DocumentKey>DOC-2</DocumentKey><RunMode>" & strRunMode & "</RunMode>"))

        Assert.Equal("DOC-2", Field(oResponse, strMethod, "DocumentKey"))
        Assert.Equal(strRunMode, Field(oResponse, strMethod, "RunMode"))
        Assert.Equal("", Field(oResponse, strMethod, "ErrorStatus"))
        If strMethod = "GetFiles" Then Assert.Equal("AudioFiles", Field(oResponse, strMethod, "AudioFiles/Sample"))
        ' Only AddFiles and GetFiles end in s, and they carry the query block, where GetRecords is
        ' 20.
        If strMethod.EndsWith("s") Then Assert.Equal("20", Field(oResponse, strMethod, "Query/Response/GetRecords"))
    End Sub

    <Theory>
    <InlineData("AddFile")>
    <InlineData("AddFiles")>
    <InlineData("GetFile")>
    <InlineData("GetFiles")>
    Public Sub A_request_that_breaks_the_schema_gives_status_1_and_its_reason(ByVal strMethod As String)
        Dim oResponse As XmlDocument = CallByName(New wAudio(), strMethod, CallType.Method,
            Request(strMethod, "<DocumentKey>DOC-1</DocumentKey><Colour>red</Colour>"))

        ' The service returns the schema failure inside the response as ErrorStatus 1 instead of
        ' throwing.
        Assert.Equal("1", Field(oResponse, strMethod, "ErrorStatus"))
        Assert.StartsWith("Request XML is not valid against Schema.", Field(oResponse, strMethod, "ErrorMessage"))
        Assert.Contains("Colour", Field(oResponse, strMethod, "ErrorMessage"))
    End Sub

    <Fact>
    Public Sub A_call_writes_its_steps_to_the_day_log()
        EmptyRunFolder()

        Call New wAudio().GetFile(Request("GetFile", "<DocumentKey>DOC-3</DocumentKey><RunMode>Test</RunMode>"))

        ' The log file is named by service and day. Each step line holds the method name and the
        ' step text between tabs.
        Dim strLog As String = File.ReadAllText(Path.Combine("Run", "Log", "wAudio_" & Date.Today.ToString("yyyy_MM_dd") & ".log"))
        Assert.Contains("RunMode: Test", strLog)
        Assert.Contains(vbTab & "GetFile" & vbTab & "Before returning Response object.", strLog)
    End Sub

    <Fact>
    Public Sub A_call_saves_its_request_and_response()
        EmptyRunFolder()

        Dim oResponse As XmlDocument = New wAudio().GetFile(Request("GetFile", "<DocumentKey>DOC-4</DocumentKey><RunMode>Test</RunMode>"))

        Dim strFolder As String = Path.Combine("Run", "Saved", "RR")
        Dim strDay As String = Path.Combine(Date.Today.ToString("yyyy"), Date.Today.ToString("MM"), Date.Today.ToString("dd"))
        ' Assert.Single needs exactly one match in the day folder, which EmptyRunFolder makes
        ' true. The part of the name between Request_ and the service name varies per call.
        Dim strRequestFile As String = Assert.Single(Directory.GetFiles(Path.Combine(strFolder, "Request", strDay), "Request_*_wAudio.GetFile.xml"))
        Dim strResponseFile As String = Assert.Single(Directory.GetFiles(Path.Combine(strFolder, "Response", strDay), "Response_*_wAudio.GetFile.xml"))
        Assert.Contains("<DocumentKey>DOC-4</DocumentKey>", File.ReadAllText(strRequestFile))
        Dim oSaved As New XmlDocument
        oSaved.Load(strResponseFile)
        ' The saved response must match the returned document exactly.
        Assert.Equal(oResponse.OuterXml, oSaved.OuterXml)
    End Sub

End Class
