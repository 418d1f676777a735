Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Configuration
Imports System.Web.Mail
Imports System.Text
Imports System.Xml
Imports Microsoft.VisualBasic
Imports System.Xml.Schema
Imports System.Globalization
Imports System.Data.OleDb
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.Marshal
Imports solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_RequestRequest
Imports solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse

''' <summary>
''' Shared server-side helpers for a web service: reading appSettings at start-up, checking and
''' optionally saving request and response XML to dated folders, and building and running SQL
''' against databases described in a two-dimensional string array whose column 0 is a friendly name,
''' column 1 a connection string and column 3 a provider invariant name. F0010_InitializationCode
''' must run before the other methods because it sets the save flag and the timestamp that every
''' saved file name reuses. For queries, GetSQLQuery reads the column schema through
''' GetTableColumnNames, checks each search seed with GetSeedValue, appends one predicate per seed
''' through GetSQL and strips the trailing conjunction with QueryTrim. GetDataSet or QueryExecute
''' then run the finished text against the row of the database array chosen by friendly name.
''' </summary>
Public Class CCommon

    Private Const M_STRCLASSNAME As String = "CCommon"
    Public g_strDatabaseType As String = "Access 2003"
    ''' <summary>
    ''' These private connection fields start empty; GetConnectionString takes the same values as
    ''' parameters rather than reading these fields.
    ''' </summary>
    Private m_strDatabaseName As String = ""
    Private m_strDataSource As String = ""
    Private m_strDatabaseUserName As String = ""
    Private m_strDatabasePassword As String = ""
    Private m_strDatabasePath As String = ""

    ''' <summary>
    ''' Set by F0010_InitializationCode from the SaveRequestResponse setting and read by
    ''' F0020_ValidateRequestXML and F0030_SaveResponseXML; while it is False, those methods write
    ''' no files.
    ''' </summary>
    Private m_blnSaveRequestResponse As Boolean = False
    ''' <summary>
    ''' Set once per F0010_InitializationCode call, so every request and response file named
    ''' afterwards by this instance carries the same stamp and can be paired; "hh" in the format is
    ''' the 12-hour hour with no AM/PM marker.
    ''' </summary>
    Private m_strRequestResponseFileFormat As String = ""

    'Server Level Constants
    Public Const RESPONSE_NO_RECORDS As String = "no records found."

    ''' <summary>
    ''' Fills the ByRef outputs and the two private fields from appSettings and returns True, or
    ''' throws a wrapped exception; arrDatabases is neither read nor written here, and strModuleName
    ''' is only used to open and tag the log.
    ''' </summary>
    Public Function F0010_InitializationCode(ByRef strRunMode_Server As String, ByRef blnVerboseErrorMessages As Boolean, ByRef strRequestSchemaPath As String, ByRef strResponseSchemaPath As String, ByRef blnEnableLog As Boolean, ByRef oLog As solraTra.Logger.Core.cLog, ByRef strLogPath As String, ByRef strModuleName As String, ByRef arrDatabases(,) As String, ByRef lintGetRecords As Long) As Boolean
        Dim strFunctionName As String = "Server InitializationCode"
        Try

            ' A missing key yields Nothing, which VB compares as an empty string, so anything
            ' other than exactly "Live" (case-sensitive) runs as Test.
            strRunMode_Server = ConfigurationManager.AppSettings.Item("RunMode")
            If strRunMode_Server <> "Live" Then strRunMode_Server = "Test" 'if run mode is not valid, set to test as default

            ' UCase on both sides makes the check case-insensitive; the flag is only ever set to
            ' True here, so a True value passed in by the caller survives any other setting.
            If UCase(ConfigurationManager.AppSettings.Item("ReturneVerboseServerErrorMessage")) = UCase("true") Then blnVerboseErrorMessages = True

            strRequestSchemaPath = ConfigurationManager.AppSettings.Item("RequestSchemaPath")

            'If Schema path is empty, default to "Request.xsd"
            If strRequestSchemaPath = "" Then strRequestSchemaPath = "Request.xsd"

            strResponseSchemaPath = ConfigurationManager.AppSettings.Item("ResponseSchemaPath")

            'If Schema path is empty, default to "Response.xsd"
            If strResponseSchemaPath = "" Then strResponseSchemaPath = "Response.xsd"

            'skip validating schema path if run mode is live.
            If strRunMode_Server = "Test" Then
                If System.IO.File.Exists(strRequestSchemaPath) = False Then
                    Throw New Exception("Server Configuration Error: Request XML Schema does not exist at following path: " & strRequestSchemaPath)
                End If

                'validate that schema file exists
                If System.IO.File.Exists(strResponseSchemaPath) = False Then
                    Throw New Exception("Server Configuration Error: Response XML Schema does not exist at following path: " & strResponseSchemaPath)
                End If
            End If

            ' Same case-insensitive test as above; unlike the verbose flag, this field is reset to
            ' False whenever the setting is not "true".
            If UCase(ConfigurationManager.AppSettings.Item("SaveRequestResponse")) = UCase("true") Then

                m_blnSaveRequestResponse = True
            Else
                m_blnSaveRequestResponse = False
            End If

            ''Assign File Name identifier i.e Time Stamp this will be same for both request and response
            m_strRequestResponseFileFormat = Date.Now.ToString("yyyy_MM_dd_hh_mm_ss_fff")

            If UCase(ConfigurationManager.AppSettings.Item("Log")) = UCase("true") Then
                blnEnableLog = True
            Else
                blnEnableLog = False
            End If

            'Maximum number of records that can be retrieved in a GetData call.
            'A missing setting is Nothing, whose ToString throws, so it falls back to 20 as well.
            Try
                ' The string converts to Long late-bound; "50" gives 50, while non-numeric text
                ' such as "abc" also throws and lands on the default of 20.
                lintGetRecords = ConfigurationManager.AppSettings.Item("GetRecords").ToString
            Catch ex As Exception
                lintGetRecords = 20
            End Try


            ' The logger is only created when logging is on; otherwise oLog keeps whatever the
            ' caller passed, which is why every log call in this class is guarded by blnEnableLog.
            If blnEnableLog Then
                strLogPath = ConfigurationManager.AppSettings.Item("LogPath")
                oLog = New solraTra.Logger.Core.cLog(strLogPath)

                oLog.LogFrequency = solraTra.Logger.Core.cLog.FileFrequency.Daily
                oLog.LogLevel = solraTra.Logger.Core.cLog.LogLevels.DetailedInfo
                oLog.RaiseError = False
                oLog.OpenLog(strModuleName)

                ' Each line records one loaded setting under the function name "New"; the database
                ' number line always writes 0.
                oLog.WriteToLog(strModuleName, "New", "RunMode: " & strRunMode_Server, "info", "10 %", solraTra.Logger.Core.cLog.LogOptions.None, 1, "", "", "", "", "", "")
                oLog.WriteToLog(strModuleName, "New", "blnVerboseErrorMessages: " & blnVerboseErrorMessages.ToString, "info", "10 %", solraTra.Logger.Core.cLog.LogOptions.None, 1, "", "", "", "", "", "")
                oLog.WriteToLog(strModuleName, "New", "strRequestSchemaPath: " & strRequestSchemaPath, "info", "10 %", solraTra.Logger.Core.cLog.LogOptions.None, 1, "", "", "", "", "", "")
                oLog.WriteToLog(strModuleName, "New", "strResponseSchemaPath: " & strResponseSchemaPath, "info", "10 %", solraTra.Logger.Core.cLog.LogOptions.None, 1, "", "", "", "", "", "")
                oLog.WriteToLog(strModuleName, "New", "m_blnSaveRequestResponse: " & m_blnSaveRequestResponse.ToString, "info", "10 %", solraTra.Logger.Core.cLog.LogOptions.None, 1, "", "", "", "", "", "")
                oLog.WriteToLog(strModuleName, "New", "lintGetRecords: " & lintGetRecords.ToString, "info", "10 %", solraTra.Logger.Core.cLog.LogOptions.None, 1, "", "", "", "", "", "")
                oLog.WriteToLog(strModuleName, "New", "intDatabaseNumber: " & 0, "info", "10 %", solraTra.Logger.Core.cLog.LogOptions.None, 1, "", "", "", "", "", "")
            End If

            Return True

        Catch ex As Exception

            ' The verbose flag may already be True from the setting read above, so a later failure
            ' can include the stack trace and source even on the first call.
            If blnVerboseErrorMessages Then

                Throw New Exception("Error in " & strFunctionName & ": " & ex.Message & vbCrLf & vbCrLf & ex.StackTrace & vbCrLf & vbCrLf & ex.Source)
            Else
                Throw New Exception("Error in " & strFunctionName & ": " & ex.Message)
            End If

        End Try

    End Function
    ''' <summary>
    ''' Returns True when the request passes; on failure it returns False with strErrorMessage set
    ''' instead of throwing. Steps run in order: null check, re-parse into a copy, optional save of
    ''' the copy, load into objRequest, schema validation. Loading and validation run only while
    ''' strErrorMessage is empty, so callers must pass an empty string.
    ''' </summary>
    Public Function F0020_ValidateRequestXML(ByVal xmlRequest As XmlDocument, ByVal blnEnableLog As Boolean, ByRef objLog As solraTra.Logger.Core.cLog, ByRef objRequest As xRequestRequest, ByVal strRequestSchemaPath As String, ByVal strModuleName As String, ByVal strFunctionName As String, ByRef strErrorMessage As String) As Boolean
        Dim strFunctionName_Local As String = "ValidateRequestXML"

        Try
            Dim blnRet As Boolean = True

            Dim strXMLFilePath As String = ""

            If xmlRequest Is Nothing Then
                strErrorMessage = "Input Request is empty."
                Return False
            End If

            Dim xmlRequestDocument As New XmlDocument
            Try
                ' Re-parsing OuterXml gives an independent copy that can be saved without touching
                ' the input, and a parse failure here is reported as not well-formed.
                xmlRequestDocument.LoadXml(xmlRequest.OuterXml)
            Catch ex As Exception
                strErrorMessage = "Input Request is not well-formed. Reason: " & ex.Message
                Return False
            End Try

            If m_blnSaveRequestResponse Then
                Try
                    ' The file name joins module and function, e.g. module "Svc" and function
                    ' "GetData" give Request_<stamp>_Svc.GetData.xml in today's Request folder.
                    strXMLFilePath = GenerateSaveXMLFileName(xmlFileType.Request, strModuleName & "." & strFunctionName)
                    xmlRequestDocument.Save(strXMLFilePath)
                    If blnEnableLog Then objLog.WriteToLog(strModuleName, strFunctionName, "Request XML is saved at " & strXMLFilePath, "info", "10 %", solraTra.Logger.Core.cLog.LogOptions.None, 1, "", "", "", "", "", "")
                Catch ex As Exception
                    ' A failed save is only logged; validation still goes ahead.
                    If blnEnableLog Then objLog.WriteToLog(strModuleName, strFunctionName, ex.Message, "error", "10 %", solraTra.Logger.Core.cLog.LogOptions.None, 1, "", "", "", "", "", "")
                Finally
                    ' Releases the copy in every case; the steps below read the original
                    ' xmlRequest, not the copy.
                    xmlRequestDocument = Nothing
                End Try
            End If

            'Validate xmlRequest
            If strErrorMessage.Length = 0 Then
                If objRequest.LoadXML(xmlRequest.InnerXml, False) = False Then

                    strErrorMessage = "Request XML could not be loaded."
                    If blnEnableLog Then objLog.WriteToLog(strModuleName, strFunctionName, strErrorMessage, "warn", "10 %", solraTra.Logger.Core.cLog.LogOptions.None, 1, "", "", "", "", "", "")
                    Return False
                End If

            End If

            If strErrorMessage.Length = 0 Then 'checks if there is any problem with input XML file

                If blnEnableLog Then objLog.WriteToLog(strModuleName, strFunctionName, "After Loading Request Xml into Request object.", "info", "10 %", solraTra.Logger.Core.cLog.LogOptions.None, 1, "", "", "", "", "", "")

                ' Nothing from Validate counts as valid, and so does a result whose message
                ' contains "Success"; any other result fails with its message attached.
                Dim objValidationResult As XmlSchemaException = objRequest.Validate(strRequestSchemaPath, False)

                If Not objValidationResult Is Nothing Then 'checks if the XML is validated against XML schema or not

                    If Not objValidationResult.Message.Contains("Success") Then

                        strErrorMessage = "Request XML is not valid against Schema. Reason: " & objValidationResult.Message
                        If blnEnableLog Then objLog.WriteToLog(strModuleName, strFunctionName, strErrorMessage, "error", "10 %", solraTra.Logger.Core.cLog.LogOptions.None, 1, "", "", "", "", "", "")
                        Return False
                    End If
                End If
            End If

            Return blnRet

        Catch ex As Exception
            strErrorMessage = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Response counterpart of the request check: only schema validation, with the same "Success"
    ''' rule, no re-parse and no saving; errors are logged under "ValidateResponseXML" rather than
    ''' the caller's function name.
    ''' </summary>
    Public Function F0020_ValidateResponseXML(ByVal blnEnableLog As Boolean, ByRef objLog As solraTra.Logger.Core.cLog, ByRef objResponse As xResponseResponse, ByVal strResponseSchemaPath As String, ByVal strModuleName As String, ByVal strFunctionName As String, ByRef strErrorMessage As String) As Boolean
        Dim strFunctionName_Local As String = "ValidateResponseXML"
        Try
            Dim blnRet As Boolean = True

            Dim objValidationResult As XmlSchemaException = objResponse.Validate(strResponseSchemaPath, False)

            If Not objValidationResult Is Nothing Then

                If Not objValidationResult.Message.Contains("Success") Then

                    strErrorMessage = "Response XML is not valid against Schema. Reason: " & objValidationResult.Message
                    If blnEnableLog Then objLog.WriteToLog(strModuleName, strFunctionName_Local, strErrorMessage, "error", "10 %", solraTra.Logger.Core.cLog.LogOptions.None, 1, "", "", "", "", "", "")
                    Return False
                End If

            End If

            Return blnRet
        Catch ex As Exception
            strErrorMessage = ex.Message
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Writes the response to a dated file when the save flag is on; strErrorMessage only chooses
    ''' the file name, and because strFunctionName is ByVal the suffix added below does not reach
    ''' the caller.
    ''' </summary>
    Public Function F0030_SaveResponseXML(ByVal blnEnableLog As Boolean, ByRef objLog As solraTra.Logger.Core.cLog, ByRef objResponse As xResponseResponse, ByVal strModuleName As String, ByVal strFunctionName As String, ByVal strErrorMessage As String) As Boolean
        Try
            Dim strXMLFilePath As String = ""

            If m_blnSaveRequestResponse Then

                Try
                    ' E.g. "GetData" becomes "GetData_Error", so an error response gets a
                    ' different name from a successful one carrying the same stamp.
                    If Not String.IsNullOrEmpty(strErrorMessage) Then strFunctionName &= "_Error" 'to keep filename unique.
                    strXMLFilePath = GenerateSaveXMLFileName(xmlFileType.Response, strModuleName & "." & strFunctionName)

                    objResponse.Save(strXMLFilePath)
                Catch ex As Exception
                    ' A failed save is logged at error level with the target path, and the method
                    ' still returns True.
                    If blnEnableLog Then objLog.WriteToLog(strModuleName, "SaveResponseXML", "Response Xml is saved at " & strXMLFilePath, "error", "10 %", solraTra.Logger.Core.cLog.LogOptions.None, 1, "", "", "", "", "", "")
                End Try
            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Chooses both the sub-folder and the file-name prefix used by GenerateSaveXMLFileName.
    ''' </summary>
    Public Enum xmlFileType
        Request
        Response
    End Enum

    ''' <summary>
    ''' Builds &lt;SaveRequestResponsePath&gt;\RR\&lt;Request or Response&gt;\yyyy\MM\dd\ and
    ''' creates it if needed, then returns e.g. ...\Response_&lt;stamp&gt;_Svc.GetData.xml inside
    ''' it.
    ''' </summary>
    Private Function GenerateSaveXMLFileName(ByVal objFileType As xmlFileType, ByVal strFunctionName As String) As String
        Try

            Dim strRequestResponse As String = ""
            If objFileType = CCommon.xmlFileType.Response Then
                strRequestResponse = "Response"

            ElseIf objFileType = CCommon.xmlFileType.Request Then
                strRequestResponse = "Request"
            End If

            ' VB string literals do not escape backslashes, so the format text holds "\\" pairs,
            ' and in a .NET custom date format "\\" outputs one literal backslash between year,
            ' month and day.
            Dim strFilePath As String = ConfigurationManager.AppSettings.Item("SaveRequestResponsePath") & "\RR\" & strRequestResponse & "\" & Date.Today.ToString("yyyy\\MM\\dd\\")
            ' Swaps the backslashes for the platform separator; on Windows this changes nothing.
            strFilePath = strFilePath.Replace("\"c, Path.DirectorySeparatorChar)



            If Not System.IO.Directory.Exists(strFilePath) Then
                ' CreateDirectory also creates every missing parent folder, so a new day or a new
                ' base path needs no extra step.
                System.IO.Directory.CreateDirectory(strFilePath)
            End If

            Dim xmlFilePath As String = strFilePath & strRequestResponse & "_" & m_strRequestResponseFileFormat & "_" & strFunctionName & ".xml"
            Return xmlFilePath

        Catch ex As Exception

            ' Rethrows carrying only the original message after a leading space.
            Throw New Exception(" " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Exact, case-sensitive lookup: "Text/HTML", Nothing and any unlisted type all fall to the
    ''' default "txt".
    ''' </summary>
    Friend Function GetFileExtensionByMIMEType(ByVal strMimeType As String) As String

        Select Case strMimeType
            Case "text/html"
                Return "htm"
            Case "text/plain"
                Return "txt"
            Case "text/richtext"
                Return "rtf"
            Case "text/xml"
                Return "xml"
            Case "image/tiff"
                Return "tiff"
            Case "image/gif"
                Return "gif"
            Case "image/jpeg"
                Return "jpg"
            Case "image/bmp"
                Return "bmp"
            Case "application/msword"
                Return "doc"
            Case "application/pdf"
                Return "pdf"
            Case Else
                'change to text by default if the type is not supported.
                Return "txt"

        End Select

    End Function

#Region "Dynamic Query Code Copy Here"

    Public Enum SQLOperation
        Add
        Update
        Delete
        GetData
        Gets
    End Enum

    ''' <summary>
    ''' GetSeedValue only ever produces Int, Bool or Str; GetSQL quotes Str values and leaves Int
    ''' and Bool unquoted.
    ''' </summary>
    Public Enum SeedDataType
        Int
        Str
        Bool
        Datetime
    End Enum

    ''' <summary>
    ''' True gives a single quote; False gives "#", the delimiter Access/Jet SQL puts around date
    ''' literals.
    ''' </summary>
    Public Function GetDateQueryCharacter(ByVal bSQLStatus As Boolean) As String

        If bSQLStatus Then
            GetDateQueryCharacter = "'"
        Else
            GetDateQueryCharacter = "#"
        End If

    End Function

    'Dynamic Query Functions
    Public Function GetSQLQuery(ByVal arrDatabases(,) As String, ByVal objSeed As Object, ByVal strSQL As String, ByRef strErrorMessage As String, Optional ByVal strTableName As String = "", Optional ByVal strDatabaseFriendlyName As String = "", Optional ByRef blnSeedProvided As Boolean = False, Optional ByVal strDateQueryChar As String = "") As String

        'Generate WHERE clause for Query
        'This function is only written for the ValueSearch type. 
        'If input value is not empty then we will add the input criteria in the WHERE clause of SQL statement else we will add all the records. 

        Dim strSeedName As String = ""
        Dim strValue As String = ""
        Dim strType As String = ""
        Dim strConjunction As String = ""
        Dim strTypeConjunction As String = ""
        Dim strSeedDataType As String = ""

        ' objSeed is late-bound, so Count and the For Each below resolve at run time; with zero
        ' seeds no schema is fetched and strSQL comes back unchanged.
        Dim intSearchSeedCount As Integer = objSeed.Count
        Dim intSeedCount As Integer = 0
        Dim dbDataTable As DataTable = Nothing

        ' If this lookup fails, dbDataTable stays Nothing, GetSeedValue rejects every seed, and
        ' the first seed ends the loop with a "not a valid seed" error.
        If intSearchSeedCount > 0 Then dbDataTable = GetTableColumnNames(arrDatabases, strTableName, strErrorMessage, strDatabaseFriendlyName)


        Dim strDatabaseProvider As String = ""
        ' A one-row array always supplies row 0 whatever the name; otherwise the first row whose
        ' column 0 equals the name exactly wins, and no match leaves the provider empty.
        For iDatabasesCount As Integer = 0 To arrDatabases.GetUpperBound(0) 'If you want to check only those databases which map to that type then user must specify that databse type as an object. 
            If arrDatabases.GetUpperBound(0) = 0 Then
                strDatabaseProvider = arrDatabases(0, 3)
            Else
                If arrDatabases(iDatabasesCount, 0).ToString = strDatabaseFriendlyName Then
                    strDatabaseProvider = arrDatabases(iDatabasesCount, 3)
                    Exit For
                End If
            End If
        Next


        Dim strDynamicQuery As String = ""
        For Each objSearchSeed As xQuerySeed In objSeed
            ' Check if we have already given all the database seeds which are defined.
            If strSQL.Substring(strSQL.Length - 6).ToUpper = " STOP " Then
                Exit For
            End If

            Dim strSeedName2 As String = ""
            Dim strValue2 As String = ""
            Dim strType2 As String = ""
            Dim strConjunction2 As String = ""
            Dim strTypeConjunction2 As String = ""

            ' Each seed uses the first filled element of BeginsWith, Contains and Exact, in that
            ' order; a seed with none of them or with an empty name is skipped and not counted.
            If objSearchSeed.eBeginsWith.xmlNode.ChildNodes.Count > 0 Then
                Dim objBeginsWithSeed As xSeedBeginsWith = objSearchSeed.eBeginsWith
                strSeedName2 = objBeginsWithSeed.eName.vString
                If String.IsNullOrEmpty(strSeedName2) Then Continue For

                strValue2 = objBeginsWithSeed.eValue.vString
                strType2 = "Begin"
                strTypeConjunction2 = objBeginsWithSeed.aType
                strConjunction2 = objBeginsWithSeed.aConjunction

            ElseIf objSearchSeed.eContains.xmlNode.ChildNodes.Count > 0 Then
                Dim objContainsSeed As xSeedContains = objSearchSeed.eContains
                strSeedName2 = objContainsSeed.eName.vString
                If String.IsNullOrEmpty(strSeedName2) Then Continue For

                strValue2 = objContainsSeed.eValue.vString
                strType2 = "Contains"
                strTypeConjunction2 = objContainsSeed.aType
                strConjunction2 = objContainsSeed.aConjunction

            ElseIf objSearchSeed.eExact.xmlNode.ChildNodes.Count > 0 Then

                Dim objExactSeed As xSeedExact = objSearchSeed.eExact
                strSeedName2 = objExactSeed.eName.vString
                If String.IsNullOrEmpty(strSeedName2) Then Continue For

                strValue2 = objExactSeed.eValue.vString
                strType2 = "Exact"
                strTypeConjunction2 = objExactSeed.aType
                strConjunction2 = objExactSeed.aConjunction

            Else
                Continue For

            End If

            'Check if this is a valid database seed from the input seed list.
            Dim strColumnName As String = strSeedName2
            ' For a single table, a prefix equal to the table name (ignoring brackets and case) is
            ' dropped for the schema lookup only: table "[Patients]" and seed "patients.Name" look
            ' up "Name", but the predicate still uses "patients.Name".
            If strTableName.IndexOf(",") < 0 And strSeedName2.IndexOf(".") > -1 Then
                Dim strSeedPrefix As String = strSeedName2.Substring(0, strSeedName2.IndexOf(".")).Trim("["c, "]"c)
                If String.Equals(strSeedPrefix, strTableName.Trim().Trim("["c, "]"c), StringComparison.OrdinalIgnoreCase) Then
                    strColumnName = strSeedName2.Substring(strSeedName2.IndexOf(".") + 1)
                End If
            End If

            Dim iSeedDataType As CCommon.SeedDataType = CCommon.SeedDataType.Str
            If GetSeedValue(strColumnName, dbDataTable, iSeedDataType) Then

                'for this provider get the quaerry to be appednened
                GetSQL(strDynamicQuery, strSeedName2, strValue2, strType2, strConjunction2, strTypeConjunction2, strDatabaseProvider, iSeedDataType, strErrorMessage)

                ' A conjunction follows every accepted seed: Name begins "Sm" with AND and Age
                ' exact 40 with AND give "Name LIKE 'Sm%' AND Age = 40 AND ", which QueryTrim cuts
                ' to "Name LIKE 'Sm%' AND Age = 40".
                strDynamicQuery &= " " & strConjunction2 & " "
                blnSeedProvided = True

            Else
                strErrorMessage = "SeedName " & strSeedName2 & " is not a valid seed for this query."
                ' Predicates built before the unknown seed are kept and still returned, with
                ' strErrorMessage set for the caller to check.
                Exit For
            End If
            objSearchSeed = Nothing

            intSeedCount += 1
        Next

        strDynamicQuery = QueryTrim(strDynamicQuery)
        ' The parentheses keep the seed conditions grouped when strSQL already holds other
        ' conditions joined by AND or OR.
        If Not String.IsNullOrEmpty(strDynamicQuery) Then strDynamicQuery = "(" & strDynamicQuery & ")"

        dbDataTable = Nothing
        ' No WHERE keyword is added here, so the caller's strSQL must already end where a
        ' condition may follow.
        strSQL &= strDynamicQuery

        Return strSQL

    End Function

    ''' <summary>
    ''' Runs "SELECT * FROM table" with SchemaOnly and returns the reader's schema table, one row
    ''' per column with ColumnName and DataType. Database lookup follows the same rule as
    ''' GetSQLQuery; no match returns Nothing without a message, and any exception returns Nothing
    ''' with strErrorMessage set.
    ''' </summary>
    Private Function GetTableColumnNames(ByVal arrDatabases(,) As String, ByVal strTableName As String, ByRef strErrorMessage As String, ByVal strDatabaseFriendlyName As String) As DataTable
        Try

            Dim strDatabaseConnectionString As String = ""
            Dim strDatabaseProvider As String = ""

            For iDatabasesCount As Integer = 0 To arrDatabases.GetUpperBound(0) 'If you want to check only those databases which map to that type then user must specify that databse type as an object. 
                If arrDatabases.GetUpperBound(0) = 0 Then
                    strDatabaseConnectionString = arrDatabases(0, 1)
                    strDatabaseProvider = arrDatabases(0, 3)
                Else
                    If arrDatabases(iDatabasesCount, 0).ToString = strDatabaseFriendlyName Then
                        strDatabaseConnectionString = arrDatabases(iDatabasesCount, 1)
                        strDatabaseProvider = arrDatabases(iDatabasesCount, 3)
                        Exit For
                    End If
                End If
            Next

            If String.IsNullOrEmpty(strDatabaseConnectionString) Then Return Nothing

            Dim dbProviderFactory As System.Data.Common.DbProviderFactory = Common.DbProviderFactories.GetFactory(strDatabaseProvider)
            Using dbConnection As System.Data.Common.DbConnection = dbProviderFactory.CreateConnection()
                dbConnection.ConnectionString = strDatabaseConnectionString
                dbConnection.Open()

                'Execute Query
                Dim strSQL As String = "SELECT * FROM " & strTableName

                Dim dbDataReader As System.Data.Common.DbDataReader
                Dim dbDataTable As DataTable

                Using dbCommand As System.Data.Common.DbCommand = dbConnection.CreateCommand
                    dbCommand.CommandText = strSQL
                    dbCommand.CommandType = CommandType.Text
                    ' SchemaOnly returns column metadata without reading rows, so the size of the
                    ' table does not matter.
                    dbDataReader = dbCommand.ExecuteReader(CommandBehavior.SchemaOnly)
                    dbDataTable = dbDataReader.GetSchemaTable()
                End Using

                dbConnection.Close()
                Return dbDataTable

            End Using


        Catch ex As Exception
            strErrorMessage = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True and sets the type when a schema row's ColumnName equals the seed name; Int32
    ''' and Double map to Int, Boolean to Bool, and every other type, including dates and Int64, to
    ''' Str. A Nothing or empty table, or no match, returns False and leaves the type unchanged.
    ''' </summary>
    Private Function GetSeedValue(ByVal strSeedName As String, ByVal dbDataTable As DataTable, ByRef objSeedDataType As SeedDataType) As Boolean

        If IsNothing(dbDataTable) = False Then
            If dbDataTable.Rows.Count > 0 Then

                For Each dbDataRow As DataRow In dbDataTable.Rows

                    If Not dbDataRow.IsNull("ColumnName") Then
                        If strSeedName = dbDataRow.Item("ColumnName") Then

                            Dim strDataType = dbDataRow.Item("DataType").ToString.ToLower
                            If strDataType = "system.int32" Or strDataType = "system.double" Then
                                objSeedDataType = SeedDataType.Int
                            ElseIf strDataType = "system.boolean" Then
                                objSeedDataType = SeedDataType.Bool
                            Else
                                objSeedDataType = SeedDataType.Str

                            End If

                            Return True
                        End If
                    End If

                Next

            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Appends one predicate, with no conjunction, to the ByRef strSQL; on a type mismatch it sets
    ''' ErrorMessage and appends nothing.
    ''' </summary>
    Private Sub GetSQL(ByRef strSQL As String, ByVal strSeedName As String, ByVal strValue As String, ByVal strType As String, ByVal strConjunction As String, ByVal strTypeConjunction As String, ByVal strDatabaseProvider As String, Optional ByVal objSeedDataType As SeedDataType = SeedDataType.Str, Optional ByRef ErrorMessage As String = "")



        'Remove a single quote from a value and add two single quotes
        If strValue.Contains("'") Then
            ' Doubling quotes keeps the value inside its quoted literal, e.g. O'Brien becomes
            ' O''Brien; Int and Bool values pass through here too before their own checks.
            strValue = strValue.Replace("'", "''")
        End If

        If String.IsNullOrEmpty(strSeedName) Then Exit Sub

        If objSeedDataType = CCommon.SeedDataType.Bool Or objSeedDataType = CCommon.SeedDataType.Int Then
            'Boolean values do not use single quotes around the data
            If objSeedDataType = CCommon.SeedDataType.Bool Then
                If strValue.ToLower <> "true" And strValue.ToLower <> "false" Then
                    ErrorMessage = "Value given for the seed " & strSeedName & " is not the correct data type. A Boolean value is required."
                    Exit Sub
                Else
                    ' With a non-empty provider name lacking "oledb", "False" becomes 0 and "True"
                    ' becomes 1, e.g. for "System.Data.SqlClient"; OleDb and an empty provider
                    ' keep the words true and false.
                    If strDatabaseProvider.Length > 0 And strDatabaseProvider.ToLower.Contains("oledb") = False Then 'MS access uses true false value in string format
                        If strValue.ToLower = "false" Then
                            strValue = 0
                        Else
                            strValue = 1
                        End If
                    End If
                End If
            ElseIf Not Double.TryParse(strValue, NumberStyles.Float, CultureInfo.InvariantCulture, Nothing) Then
                ErrorMessage = "Value given for the seed " & strSeedName & " is not the correct data type. A numeric value is required."
                Exit Sub
            End If

            'Add Not between
            If strTypeConjunction.ToLower = "not" Then
                strSQL &= strSeedName & " <> " & strValue & ""
            Else
                strSQL &= strSeedName & " = " & strValue & ""
            End If

            Exit Sub
        End If

        ' Str values are quoted by match type: Begin gives LIKE 'v%', Contains gives LIKE '%v%',
        ' Exact gives = 'v'; an unlisted type appends nothing.
        Select Case strType
            Case "Begin"
                'Add Not between
                If strTypeConjunction.ToLower = "not" Then
                    strSQL &= strSeedName & " NOT LIKE '" & strValue & "%'"
                Else
                    strSQL &= strSeedName & " LIKE '" & strValue & "%'"
                End If
            Case "Contains"
                'Add Not between
                If strTypeConjunction.ToLower = "not" Then
                    strSQL &= strSeedName & " NOT LIKE '%" & strValue & "%'"
                Else
                    strSQL &= strSeedName & " LIKE '%" & strValue & "%'"
                End If
            Case "Exact"
                If strTypeConjunction.ToLower = "not" Then
                    strSQL &= strSeedName & " <> '" & strValue & "'"
                Else
                    strSQL &= strSeedName & " = '" & strValue & "'"
                End If
            ' GetSQLQuery only passes Begin, Contains or Exact, so this branch is reached only by
            ' other callers.
            Case "DateRange"

                If strConjunction.ToUpper = "AND NOT" Then
                    strSQL &= " AND " & strSeedName & " <> '" & strValue & "'"
                ElseIf strConjunction.ToUpper = "OR NOT" Then
                    strSQL &= " OR " & strSeedName & " <> '" & strValue & "'"
                Else
                    ' Here the value must carry its own operator, e.g. a value of " >= '<start>'"
                    ' produces "Col >= '<start>'".
                    strSQL &= strSeedName & strValue
                End If


        End Select

    End Sub

#End Region

#Region "Query Execute"

    ''' <summary>
    ''' Runs one statement with ExecuteNonQuery and returns True, or throws with the same message
    ''' stored in strErrorMessage; it never returns False.
    ''' </summary>
    Public Function QueryExecute(ByVal strSQL As String, ByVal arrDatabases(,) As String, ByRef strErrorMessage As String, Optional ByVal strDatabaseFriendlyName As String = "") As Boolean
        Dim strFunctionName As String = "QueryExecute"
        Try

            Dim strDatabaseConnectionString As String = ""
            Dim strDatabaseProvider As String = ""
            Dim blnFound As Boolean = False

            ' An empty name uses row 0 directly; otherwise the same one-row and exact-name rules
            ' as GetSQLQuery apply, and no match throws.
            If strDatabaseFriendlyName = "" Then
                strDatabaseConnectionString = arrDatabases(0, 1)
                strDatabaseProvider = arrDatabases(0, 3)
                blnFound = True
            Else
                For iObject As Integer = 0 To arrDatabases.GetUpperBound(0) 'If you want to check only those databases which map to that type then user must specify that databse type as an object.
                    'databases as an object for the type  then

                    If arrDatabases.GetUpperBound(0) = 0 Then
                        strDatabaseConnectionString = arrDatabases(0, 1)
                        strDatabaseProvider = arrDatabases(0, 3)
                        blnFound = True
                    Else
                        If arrDatabases(iObject, 0).ToString = strDatabaseFriendlyName Then
                            strDatabaseConnectionString = arrDatabases(iObject, 1)
                            strDatabaseProvider = arrDatabases(iObject, 3)
                            blnFound = True
                            Exit For
                        End If
                    End If
                Next
            End If
            ' This throw sits inside the Try, so the caller receives "Error in QueryExecute:
            ' Message: Server Configuration Error: ...".
            If blnFound = False Then Throw New Exception("Server Configuration Error: No database matches the value for strDatabaseFriendlyName: " & strDatabaseFriendlyName & ".")

            Dim dbProviderFactory As System.Data.Common.DbProviderFactory = Common.DbProviderFactories.GetFactory(strDatabaseProvider)
            ' The Using blocks dispose the command and connection even when the statement throws.
            Using dbConnection As System.Data.Common.DbConnection = dbProviderFactory.CreateConnection()
                dbConnection.ConnectionString = strDatabaseConnectionString
                dbConnection.Open()

                Using dbCommand As System.Data.Common.DbCommand = dbConnection.CreateCommand
                    dbCommand.CommandText = strSQL
                    dbCommand.CommandType = CommandType.Text
                    dbCommand.ExecuteNonQuery()
                End Using
            End Using

            Return True
        Catch ex As Exception
            strErrorMessage = "Error in " & strFunctionName & ": Message: " & ex.Message
            Throw New Exception(strErrorMessage)
        End Try

    End Function

#End Region

#Region "Dynamic Query Return Dataset"

    ''' <summary>
    ''' Chooses the database like QueryExecute, then runs every semicolon-separated part through a
    ''' data adapter, filling all results into one DataSet; failures are rethrown with
    ''' strErrorMessage also set.
    ''' </summary>
    Public Function GetDataSet(ByVal arrDatabases(,) As String, ByVal strSQL As String, ByRef strErrorMessage As String, ByVal strDatabaseFriendlyName As String) As DataSet
        Dim strFunctionName As String = "GetDataSet"
        Try

            Dim strDatabaseConnectionString As String = ""
            Dim strDatabaseProvider As String = ""
            Dim blnFound As Boolean = False

            If strDatabaseFriendlyName = "" Then
                strDatabaseConnectionString = arrDatabases(0, 1)
                strDatabaseProvider = arrDatabases(0, 3)
                blnFound = True
            Else
                For iObject As Integer = 0 To arrDatabases.GetUpperBound(0) 'If you want to check only those databases which map to that type then user must specify that databse type as an object.
                    'databases as an object for the type  then

                    If arrDatabases.GetUpperBound(0) = 0 Then
                        strDatabaseConnectionString = arrDatabases(0, 1)
                        strDatabaseProvider = arrDatabases(0, 3)
                        blnFound = True
                    Else
                        If arrDatabases(iObject, 0).ToString = strDatabaseFriendlyName Then
                            strDatabaseConnectionString = arrDatabases(iObject, 1)
                            strDatabaseProvider = arrDatabases(iObject, 3)
                            blnFound = True
                            Exit For
                        End If
                    End If
                Next
            End If
            If blnFound = False Then Throw New Exception("Server Configuration Error: No database matches the value for strDatabaseFriendlyName: " & strDatabaseFriendlyName & ".")

            Dim dsReturn As New DataSet
            Dim dbProviderFactory As System.Data.Common.DbProviderFactory = Common.DbProviderFactories.GetFactory(strDatabaseProvider)
            Using dbConnection As System.Data.Common.DbConnection = dbProviderFactory.CreateConnection()
                dbConnection.ConnectionString = strDatabaseConnectionString
                dbConnection.Open()

                'Execute SQL on database
                Dim arrSQLs() As String = strSQL.Split(";"c)
                For Each strFinalSQL As String In arrSQLs

                    Using dbCommand As System.Data.Common.DbCommand = dbConnection.CreateCommand
                        dbCommand.CommandText = strFinalSQL
                        dbCommand.CommandType = CommandType.Text
                        Using dbAdapter As System.Data.Common.DbDataAdapter = dbProviderFactory.CreateDataAdapter()
                            dbAdapter.SelectCommand = dbCommand
                            dbAdapter.Fill(dsReturn)
                        End Using
                    End Using
                Next

                dbConnection.Close()

            End Using

            Return dsReturn

        Catch ex As Exception
            strErrorMessage = "Error in " & strFunctionName & ": Message: " & ex.Message
            Throw New Exception(strErrorMessage)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Expects strSQL to end just after the opening column parenthesis and appends names, ") VALUES
    ''' (" and values from two parallel comma lists, dropping pairs whose value is empty or exactly
    ''' ''. Names "A,B,C" with values "1,'',3" give "A,C) VALUES (1,3)". A names list longer than
    ''' the values list throws.
    ''' </summary>
    Private Function GenerateDynamicQueryforInsert(ByVal strSQL As String, ByVal strColumnNames As String, ByVal strColumnValues As String) As String

        Dim arrColumnNames() As String = strColumnNames.Split(",")
        Dim arrColumnValues() As String = strColumnValues.Split(",")
        ' VB sizes the array by upper bound, so it has one spare slot past the last value, which
        ' the second loop skips.
        Dim arrFinalIncludeArray(arrColumnValues.Length) As String 'This is an exclude array where four arrays are exlcud if the value=''
        Dim strColumnNamesdb As String = ""
        For iColCount As Integer = 0 To arrColumnNames.Length - 1
            'Populate final include array
            If arrColumnValues(iColCount).Length > 0 Then
                If arrColumnValues(iColCount) <> "''" Then
                    If strColumnNamesdb.Length = 0 Then
                        strColumnNamesdb = arrColumnNames(iColCount)
                    Else
                        strColumnNamesdb &= "," & arrColumnNames(iColCount)
                    End If
                    ' The column index is stored as a string and converted back to an integer when
                    ' used as an index below.
                    arrFinalIncludeArray(iColCount) = iColCount
                Else
                    arrFinalIncludeArray(iColCount) = "" 'If this assignment is not done then the query fails as arrinclude array is blank.
                End If
            Else
                arrFinalIncludeArray(iColCount) = ""
            End If
        Next
        strSQL &= strColumnNamesdb & ") VALUES ("

        Try
            ' Stopping at Length - 2 leaves out the spare slot; empty entries mark dropped
            ' columns.
            For iIncludeArray As Integer = 0 To arrFinalIncludeArray.Length - 2
                If arrFinalIncludeArray(iIncludeArray).Length > 0 Then
                    strSQL &= arrColumnValues(arrFinalIncludeArray(iIncludeArray)) & ","
                End If
            Next
        Catch ex As Exception
            strSQL &= ")"
        End Try

        ' Removes the comma after the last value and closes the list.
        strSQL = strSQL.Substring(0, strSQL.Length - 1) & ")"

        Return strSQL
    End Function


    ''' <summary>
    ''' Appends "name=value" pairs for values that are neither empty nor '', then strSQLEndPart:
    ''' names "A,B", values "1,''" and end " WHERE ID=5" add "A=1 WHERE ID=5".
    ''' </summary>
    Private Function GenerateDynamicQueryforUpdate(ByVal strSQL As String, ByVal strColumnNames As String, ByVal strColumnValues As String, ByVal strSQLEndPart As String) As String

        Dim arrColumnNames() As String = strColumnNames.Split(",")
        Dim arrColumnValues() As String = strColumnValues.Split(",")
        Dim arrFinalIncludeArray(arrColumnValues.Length) As String 'This is an exclude array where four arrays are exlcud if the value=''
        Dim strColumnNamesUpdate As String = ""
        For iColCount As Integer = 0 To arrColumnNames.Length - 1
            'Populate final include array
            If arrColumnValues(iColCount).Length > 0 Then
                If arrColumnValues(iColCount) <> "''" Then
                    If strColumnNamesUpdate.Length = 0 Then
                        strColumnNamesUpdate = arrColumnNames(iColCount) & "=" & arrColumnValues(iColCount)
                    Else
                        strColumnNamesUpdate &= "," & arrColumnNames(iColCount) & "=" & arrColumnValues(iColCount)
                    End If
                End If
            End If
        Next
        strSQL &= strColumnNamesUpdate & strSQLEndPart

        Return strSQL
    End Function


    ''' <summary>
    ''' Parses with the current culture and returns 12-hour time, e.g. "14:05" gives "02:05 PM"
    ''' under en-US; text that cannot be parsed comes back unchanged.
    ''' </summary>
    Public Function GetTime(ByVal strTime As String) As String

        Try
            Dim objDateTime As DateTime = DateTime.Parse(strTime)
            Dim strConvertedTime As String = objDateTime.ToString("hh:mm tt")
            Return strConvertedTime

        Catch ex As Exception
            Return strTime

        End Try

    End Function

    ''' <summary>
    ''' Trims the text and doubles every single quote, e.g. " O'Brien " gives "O''Brien"; text
    ''' without a quote is returned trimmed, and any exception returns "".
    ''' </summary>
    Private Function GetDatabaseString(ByVal str As String) As String

        Dim word As String
        Dim char1 As Char
        Dim intLen As Int32

        Dim indx As Int32

        Try

            str = Trim(str)
            ' InStr is 1-based and returns 0 when the quote is absent.
            If InStr(1, str, "'") = 0 Then
                Return (str)
            Else
                word = ""
                intLen = Len(str)
                indx = 1

                Do
                    char1 = Mid(str, indx, 1)
                    indx = indx + 1
                    word = word & char1
                    ' After the increment indx is at most intLen + 1 throughout the loop, so this
                    ' condition holds for every apostrophe, including a final one.
                    If ((indx <= (intLen + 1)) And (char1 = "'")) Then
                        word = word & char1
                    End If
                Loop Until indx > intLen
                str = word
                Return (word)
            End If

        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Removes at most one trailing " AND ", " OR " or " STOP ", in any case: "A = 1 AND " gives "A
    ''' = 1"; an empty conjunction leaves two spaces, which are not trimmed.
    ''' </summary>
    Friend Function QueryTrim(ByVal strQuery As String) As String

        If strQuery.EndsWith(" AND ", True, CultureInfo.InvariantCulture) Then
            Return strQuery.Remove(strQuery.Length - 5)
        ElseIf strQuery.EndsWith(" OR ", True, CultureInfo.InvariantCulture) Then
            Return strQuery.Remove(strQuery.Length - 4)
        ElseIf strQuery.EndsWith(" STOP ", True, CultureInfo.InvariantCulture) Then
            Return strQuery.Remove(strQuery.Length - 6)
        Else
            Return strQuery
        End If

    End Function


    ''' <summary>
    ''' Builds a connection string from a case-insensitive type name. Access needs an existing file
    ''' and picks Jet for "mdb" or ACE for "accdb" (case-sensitive), adding Uid/Pwd only when both
    ''' are given; Oracle needs source, user and password, SQL Server also a database name. mysql,
    ''' postgre and other throw, and an unlisted type returns "". Errors are rethrown with the stack
    ''' trace.
    ''' </summary>
    Private Function GetConnectionString(ByVal strDatabaseType As String, ByVal strDatabasePath As String, ByVal strDataSource As String, ByVal strDatabaseName As String, ByVal strDatabaseUserName As String, ByVal strDatabasePassword As String) As String
        Dim strFunctionName As String = "GetConnectionString"
        Dim strExtension As String
        Dim strConnectionString As String = ""
        Try
            Select Case strDatabaseType.ToLower
                Case "access 2000", "access 2003", "access 2007", "access 2010"
                    If System.IO.File.Exists(strDatabasePath) Then
                        ' InStrRev returns 0 for a path without a dot, so Mid returns the whole
                        ' path, which then fails the extension check.
                        strExtension = Mid(strDatabasePath, InStrRev(strDatabasePath, ".") + 1)
                        Select Case strExtension
                            Case "mdb"
                                strConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & strDatabasePath & ";Persist Security Info=False;"
                            Case "accdb"
                                strConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strDatabasePath & ";Persist Security Info=False;"
                            Case Else
                                Throw New Exception("The file extension: '" & strExtension & "' is not a valid Microsoft Access file extension.  Cannot create connection string for Microsoft Access.")
                        End Select

                        If strDatabaseUserName <> "" And strDatabasePassword <> "" Then
                            strConnectionString &= "Uid=" & strDatabaseUserName & ";Pwd=" & strDatabasePassword & ";"
                        End If

                    Else
                        Throw New Exception("File does not exist at Database Path: '" & strDatabasePath & ".'  Cannot create connection string for Microsoft Access.")
                    End If

                Case "oracle"
                    If strDataSource = "" Then Throw New Exception("Database Data Source is blank.  Cannot create connection string for Oracle.")
                    If strDatabaseUserName = "" Then Throw New Exception("Database Username is blank.  Cannot create connection string for Oracle.")
                    If strDatabasePassword = "" Then Throw New Exception("Database Password is blank.  annot create connection string for Oracle.")

                    strConnectionString = "Data Source=" & strDataSource & ";User Id=" & strDatabaseUserName & ";Password=" & strDatabasePassword & ";"

                Case "sql server 2000", "sql server 2005", "sql server 2008"
                    If strDatabaseName = "" Then Throw New Exception("Database Name is blank.  Cannot create connection string for Microsoft SQL Server.")
                    If strDataSource = "" Then Throw New Exception("Database Data Source is blank.  Cannot create connection string for Microsoft SQL Server.")
                    If strDatabaseUserName = "" Then Throw New Exception("Database Username is blank.  Cannot create connection string for Microsoft SQL Server.")
                    If strDatabasePassword = "" Then Throw New Exception("Database Password is blank.  annot create connection string for Microsoft SQL Server.")

                    strConnectionString = "Data Source=" & strDataSource & ";Initial Catalog=" & strDatabaseName & ";Persist Security Info=True;User ID=" & strDatabaseUserName & ";Password=" & strDatabasePassword & ";"

                Case "mysql"
                    Throw New Exception("Database Type: '" & strDatabaseType & "' not supported.  Cannot create connection string.")

                Case "postgre"
                    Throw New Exception("Database Type: '" & strDatabaseType & "' not supported.  Cannot create connection string.")

                Case "other"
                    Throw New Exception("Database Type: '" & strDatabaseType & "' is unrecognized.  Cannot create connection string.")

            End Select

            Return strConnectionString

        Catch ex As Exception
            GetConnectionString = ""
            Throw New Exception("Error in " & strFunctionName & ": " & ex.Message & vbCrLf & vbCrLf & ex.StackTrace)
        End Try

    End Function

    ''' <summary>
    ''' Reads the named column of the reader's current row as text; a Nothing reader, a DBNull value
    ''' or an unknown column name (GetOrdinal throws, caught below) all give "". The caller must
    ''' already have called Read.
    ''' </summary>
    Public Function GetFieldValue(ByVal DataReader As System.Data.Common.DbDataReader, ByVal FieldName As String) As String

        If DataReader Is Nothing Then Return ""

        Try
            Dim ordCode As Integer = DataReader.GetOrdinal(FieldName)

            If Not DataReader.IsDBNull(ordCode) Then
                Return DataReader.GetValue(ordCode).ToString
            Else
                Return ""

            End If

        Catch ex As Exception
            Return ""

        End Try

    End Function


    'Validate String against Regular Expression Pattern
    Public Function ValidateStringByExpression(ByVal strDataElementName As String, ByVal strString As String, ByVal strRegularExpression As String, ByVal strUse As String) As Boolean
        ' An empty value passes only when use is exactly "Optional" or "Conditional"; for any
        ' other use an empty string passes only if the pattern can match empty text.
        If String.IsNullOrEmpty(strString) And (strUse = "Optional" Or strUse = "Conditional") Then Return True

        Dim strErrorMessage As String = ""
        ' Only the first match is checked, and it must start at 0 and span the whole string:
        ' "\d{3}" on "1234" matches "123", length 3 not 4, so it fails; "a|ab" on "ab" matches "a"
        ' first and also fails.
        Dim objRegex As New System.Text.RegularExpressions.Regex(strRegularExpression)
        Dim objRegexMatch As System.Text.RegularExpressions.Match = objRegex.Match(strString)

        If Not (objRegexMatch.Success AndAlso objRegexMatch.Index = 0 AndAlso _
               objRegexMatch.Length = strString.Length) Then
            strErrorMessage = strDataElementName & " value is incorrect. The incorrect submitted value is '" & strString & "'.  A correct value must match the following regular expression: " & strRegularExpression & "."
            objRegexMatch = Nothing

            ' A mismatch throws with the element name, value and pattern, so the method either
            ' returns True or throws.
            Throw New Exception(strErrorMessage)
        End If

        objRegexMatch = Nothing

        Return True

    End Function


End Class
