<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Requests as the SOAP host hands them to a web method, and the fields of its response. The
''' service's folders (App.config) lie under Run/, which each test that uses them empties first.
''' </summary>
Friend Module TestRequests

    Public Function Request(ByVal strMethod As String, ByVal strFields As String) As XmlDocument
        Dim oRequest As New XmlDocument
        oRequest.LoadXml("<Request><Audio><" & strMethod & ">" & strFields & "</" & strMethod & "></Audio></Request>")
        Return oRequest
    End Function

    Public Function Field(ByVal oResponse As XmlDocument, ByVal strMethod As String, ByVal strPath As String) As String
        Return oResponse.SelectSingleNode("/Response/Audio/" & strMethod & "/" & strPath).InnerText
    End Function

    Public Sub EmptyRunFolder()
        If Directory.Exists("Run") Then Directory.Delete("Run", True)
    End Sub

End Module
