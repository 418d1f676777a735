Imports solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_RequestRequest
Imports solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse
Imports solraTra.Medical_Surgery_OperativeNote_Test01_BuildingBlocks_Job.v01

Public Class XmlBindingTests

    <Fact>
    Public Sub A_request_that_breaks_the_schema_is_refused_with_the_reason()
        Dim strErrorMessage As String = ""
        ' Colour is not in Request.xsd, so validation returns False. The schema's reason, which
        ' names the element, follows the fixed prefix.
        Dim blnValid As Boolean = New CCommon().F0020_ValidateRequestXML(Request("AddFile", "<DocumentKey>DOC-1</DocumentKey><Colour>red</Colour>"),
            False, Nothing, New xRequestRequest(), "Request.xsd", "wAudio", "AddFile", strErrorMessage)

        Assert.False(blnValid)
        Assert.StartsWith("Request XML is not valid against Schema. Reason: ", strErrorMessage)
        Assert.Contains("Colour", strErrorMessage)
    End Sub

    <Fact>
    Public Sub A_response_as_AddFiles_fills_it_is_valid_and_an_empty_one_is_not()
        Dim oFilled As New xResponseResponse()
        ' The AddFiles response is loaded into the typed response object, then validated against
        ' Response.xsd. An empty response object fails, so the schema needs fields that AddFiles
        ' fills.
        oFilled.LoadXML(New wAudio().AddFiles(Request("AddFiles", "<DocumentKey>DOC-1</DocumentKey><RunMode>Test</RunMode>")).OuterXml, False)
        Dim strErrorMessage As String = ""

        Assert.True(New CCommon().F0020_ValidateResponseXML(False, Nothing, oFilled, "Response.xsd", "wAudio", "AddFiles", strErrorMessage))
        Assert.Equal("", strErrorMessage)
        ' The reused strErrorMessage is empty before this call and holds the failure reason after
        ' it.
        Assert.False(New CCommon().F0020_ValidateResponseXML(False, Nothing, New xResponseResponse(), "Response.xsd", "wAudio", "AddFiles", strErrorMessage))
        Assert.StartsWith("Response XML is not valid against Schema. Reason: ", strErrorMessage)
    End Sub

    <Fact>
    Public Sub A_loaded_job_yields_its_audio_files()
        Dim oJob As New xJobJob()
        ' LoadXML reports failure by returning False, as it does for the unclosed element, instead
        ' of throwing.
        Assert.True(oJob.LoadXML("<AudioFiles Key=""job1""><AudioFiles><AudioFile><ID>a1</ID><File>AAE=</File></AudioFile><AudioFile><ID>a2</ID><File>AgM=</File></AudioFile></AudioFiles></AudioFiles>", False))
        Assert.False(New xJobJob().LoadXML("<AudioFiles>", False))

        Dim lstFiles As New List(Of String)
        ' The inner AudioFiles list yields its AudioFile entries in document order, and the File
        ' text comes back as written.
        For Each xAudioFile As xAudioFilesAudioFile In oJob.eAudioFiles.eAudioFileCol
            lstFiles.Add(xAudioFile.eID.vString & "=" & xAudioFile.eFile.vString)
        Next
        Assert.Equal({"a1=AAE=", "a2=AgM="}, lstFiles)
    End Sub

End Class
