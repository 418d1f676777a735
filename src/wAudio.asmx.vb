' Exposes the audio web methods as one fixed pipeline over a shared helper object, m_oCommon, and
' a file-handling core object, m_oCoreAudio. The constructor pulls schema paths, logging and
' database settings through the common initializer, then reads inbox, outbox, temp, move and
' archive settings from application configuration into fields. Every web method builds a new
' response in m_xResponse, validates and unpacks the request, branches on the request's run mode,
' fills and validates the response, returns its DOM, and hands the same object to the save step in
' Finally. In Live mode, AddFiles turns a job document into per-file audio writes under the inbox,
' while GetFiles has the core object assemble the outbox into an audio-files document and then
' optionally moves and prunes files.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml

Imports System.Xml.Serialization

Imports solraTra.Logger.Core
Imports solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse
Imports solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_RequestRequest
Imports solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse.eDateOperator
Imports solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_RequestRequest.eDateOperator
Imports solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse.eConjunction
Imports solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_RequestRequest.eConjunction
Imports solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_RequestRequest.eAddress.aType
Imports solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse.eAddress.aType
Imports solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_RequestRequest.eEmail.aType
Imports solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse.eEmail.aType
Imports solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_RequestRequest.ePhone.aType
Imports solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse.ePhone.aType
Imports solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_RequestRequest.eIdentifier.aType
Imports solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse.eIdentifier.aType

Imports solraTra.Medical_Surgery_OperativeNote_Test01_BuildingBlocks_Job.v01
Imports solraTra.Medical_Surgery_OperativeNote_Test01_BuildingBlocks_AudioFiles.v01
Imports solraTra.Medical_Surgery_OperativeNote_Test01_BuildingBlocks_AudioFiles.v02


''' <summary>
''' ASMX service with four methods. Each takes an XmlDocument request checked against the request
''' schema and returns an XmlDocument response checked against the response schema. Exceptions
''' inside a method become a response with status 99 instead of leaving the method. An empty status
''' means success, 1 means the request or the response failed its schema, and 88 comes from
''' GetFiles when no files were returned. In Live mode AddFiles writes job and audio files to the
''' inbox, and GetFiles reads files from the outbox and moves them. Test mode only echoes the request.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://service.solratra.org/Service/Medical/Surgery/OperativeNote/Test01/Audio/RR/01/Request/Audio/01/")> _
<System.Web.Services.WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)> _
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class wAudio
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Module name handed to the common initializer and to every WriteToLog, request validation,
    ''' response validation and save call, so log lines from all four methods share one source name.
    ''' </summary>
    Const strModule As String = "wAudio"
    ''' <summary>
    ''' Log writer filled by the common initializer. WriteToLog and Dispose only touch it when
    ''' m_blnEnableLog is True, so it is only needed when logging is on.
    ''' </summary>
    Dim m_oLog As cLog
    Dim m_blnEnableLog As Boolean = False
    Dim m_blnIsDisposed As Boolean = False
    ''' <summary>
    ''' Response for the call in progress. It is a field so the validation, Catch and Finally paths
    ''' all work on one object. Each web method replaces it on entry, so values from an earlier call
    ''' on the same instance never reach the next response.
    ''' </summary>
    Dim m_xResponse As xResponseResponse
    Dim m_strRunMode As String = ""
    Dim m_blnVerboseErrorMessages As Boolean = False
    Dim m_strLogPath As String = ""
    ''' <summary>
    ''' Two-dimensional array with upper bounds 0 and 2, so one row of three entries. The
    ''' initializer fills it, and each db helper passes it unchanged to QueryExecute.
    ''' </summary>
    Dim m_arrDatabases(0, 2) As String
    Dim m_strRequestSchemaPath As String = ""
    Dim m_strResponseSchemaPath As String = ""
    Dim m_oCommon As New CCommon
    ''' <summary>
    ''' Defaults to 20 unless the initializer changes it. AddFiles and GetFiles copy it into
    ''' lngGetRecords, which goes out as the GetRecords value of the query echo.
    ''' </summary>
    Dim m_lintGetRecords As Long = 20
    ''' <summary>
    ''' Every path-building, audio-saving, outbox-reading, moving and cleanup call in the Live
    ''' branches goes through this object. The job XML save is the exception, because it is done by
    ''' the job object itself.
    ''' </summary>
    Dim m_oCoreAudio As New CoreAudio.Core
    Dim m_strDatabasePath As String

    ''' <summary>
    ''' Root folder that AddFiles passes to CreateDirectory, both for the job XML path and for each
    ''' audio file path.
    ''' </summary>
    Dim m_strInboxRemote As String = ""
    Dim m_strInboxRemoteArchive As String = ""

    ''' <summary>
    ''' Folder that GetFiles hands to the outbox-reading call. When Move is on, it is also the
    ''' source folder of the move into OutboxRemoteArchive.
    ''' </summary>
    Dim m_strOutboxRemote As String = ""
    ''' <summary>
    ''' Target of the move step, and the folder passed with the day count to the archive cleanup
    ''' call in GetFiles.
    ''' </summary>
    Dim m_strOutboxRemoteArchive As String = ""

    Dim m_strTempDirectory As String = ""
    ''' <summary>
    ''' When True, GetFiles runs the move step after an outbox read that raised neither an XML error
    ''' nor an exception.
    ''' </summary>
    Dim m_bMove As Boolean = False

    Dim m_bArchive As Boolean = False
    ''' <summary>
    ''' Day count kept as text after an Int16 round-trip in the constructor. The exact text "0"
    ''' turns cleanup off, and any other value is turned back into a number with CInt in GetFiles.
    ''' </summary>
    Dim m_strArchiveCleanUpDays As String = ""

    ''' <summary>
    ''' Runs once per service instance, before any web method. A failure here throws out of the
    ''' constructor, so the instance is never created and none of the status-99 handling in the web
    ''' methods can apply. Such failures include a missing key read with ToString, a Move value that
    ''' is not a Boolean, or a day count outside the Int16 range.
    ''' </summary>
    Sub New()
        MyBase.New()

        'Initialization code
        'This also makes sure that all variables are in the same sequence and are defined in COMMON
        'You have to make sure that the variables are the same name as defined in COMMON 
        m_oCommon.F0010_InitializationCode(m_strRunMode, m_blnVerboseErrorMessages, _
                                           m_strRequestSchemaPath, m_strResponseSchemaPath, _
                                           m_blnEnableLog, m_oLog, m_strLogPath, strModule, _
                                           m_arrDatabases, m_lintGetRecords)

        ' AppSettings returns Nothing for a missing key, and ToString on Nothing throws
        ' NullReferenceException. So InboxRemote, InboxRemoteArchive, OutboxRemote,
        ' OutboxRemoteArchive, TempDirectory, Move and LogArchive must all be present in
        ' configuration.
        m_strInboxRemote = System.Configuration.ConfigurationManager.AppSettings("InboxRemote").ToString
        m_strInboxRemoteArchive = System.Configuration.ConfigurationManager.AppSettings("InboxRemoteArchive").ToString

        m_strOutboxRemote = System.Configuration.ConfigurationManager.AppSettings("OutboxRemote").ToString
        m_strOutboxRemoteArchive = System.Configuration.ConfigurationManager.AppSettings("OutboxRemoteArchive").ToString

        m_strTempDirectory = System.Configuration.ConfigurationManager.AppSettings("TempDirectory").ToString
        ' Convert.ToBoolean on a string accepts True or False in any letter case and throws
        ' FormatException for anything else. For example, "yes" or "1" makes construction fail.
        m_bMove = Convert.ToBoolean(System.Configuration.ConfigurationManager.AppSettings("Move").ToString)
        ' Here Convert.ToBoolean gets the setting itself, so a missing Archive key gives False
        ' rather than an error.
        m_bArchive = Convert.ToBoolean(System.Configuration.ConfigurationManager.AppSettings("Archive"))
        ' Convert.ToInt16 of a missing (Nothing) setting yields 0, which later switches archive
        ' cleanup off. "30" becomes 30 and then the text "30". "40000" overflows Int16 and throws
        ' OverflowException, and "7.5" throws FormatException.
        m_strArchiveCleanUpDays = Convert.ToInt16(System.Configuration.ConfigurationManager.AppSettings("ArchiveCleanUpDays")).ToString
        m_strLogArchive = System.Configuration.ConfigurationManager.AppSettings("LogArchive").ToString

    End Sub

    ''' <summary>
    ''' Although this field is declared below the constructor, its empty initializer runs right
    ''' after MyBase.New and before the constructor body. The configured LogArchive value read in
    ''' the constructor is therefore not overwritten.
    ''' </summary>
    Dim m_strLogArchive As String = ""
#Region " Standard Code for Dispose and WriteToLog "
    'Standard Code for Dispose and WriteToLog
    Public Overloads Sub Dispose()
        ' Goes through the protected overload with disposing set to True, then tells the garbage
        ' collector that this instance needs no finalizer run.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes log closing happen once. A second Dispose call skips CloseLog and the
        ' reset of m_oLog, but still reaches the base Dispose below.
        If Not Me.m_blnIsDisposed Then
            ' CloseLog is called only when logging was enabled, the same rule WriteToLog follows
            ' before it touches m_oLog.
            If m_blnEnableLog Then m_oLog.CloseLog()
            m_oLog = Nothing
        End If
        Me.m_blnIsDisposed = True
        ' Runs on every Dispose call, whatever the flag says, so base cleanup is never skipped.
        MyBase.Dispose(disposing)
    End Sub

    Private Sub WriteToLog(ByVal strModuleName As String, _
                                ByVal strFunctionName As String, _
                                ByVal strMessage As String, _
                                ByVal LogLevel As String)

        ' With logging off, every WriteToLog call in the web methods does nothing, so the many
        ' numbered progress lines add no work. When logging is on, each entry gets the same fixed
        ' trailing arguments.
        If m_blnEnableLog Then
            m_oLog.WriteToLog(strModuleName, strFunctionName, _
                                strMessage, LogLevel, "10 %", cLog.LogOptions.None, 1, "", "", "", "", "", "")
        End If
    End Sub

#End Region

#Region " AddFile "
    'AddFile - Code generated on Tuesday, November 07, 2006
    <WebMethod()> Public Function AddFile(ByVal Request As XmlDocument) As XmlDocument

        'Declare variables
        Dim strDocumentKey As String = ""
        ' These locals keep the request values outside the Try so the Catch block can echo
        ' whatever was read before a failure. Values not reached by then stay empty in the error
        ' response.
        Dim strPatientName As String = ""
        Dim strMedicalRecordsNumber As String = ""
        Dim strFileKey As String = ""
        Dim strFile As String = ""
        Dim strRunMode As String = ""
        ' Its empty value is what goes out as eErrorStatus on success.
        Dim strErrorStatus As String = ""
        Dim strErrorMessage As String = ""


        'Variable used in Dispose and WriteToLog
        m_xResponse = New xResponseResponse()
        ' The output settings are fixed before the Try, so the normal return, the Catch return and
        ' the Finally save all serialize the response the same way.
        m_xResponse.xmlDeclaration = solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse.xmlEncodingFormat.eUTF16
        m_xResponse.OutputXML = solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse.xmlOutputFormat.eAttribute

        'Function name used for logging
        Const strFunctionName As String = "AddFile"

        ' When F0020_ValidateRequestXML returns False, only status 1 and its message are filled
        ' here, and the response validation below can still replace them.
        Try

            'Code generated on Tuesday, November 07, 2006
            Dim xRequest As New xRequestRequest()

            'Validate XML 
            If m_oCommon.F0020_ValidateRequestXML(Request, m_blnEnableLog, m_oLog, xRequest, _
                m_strRequestSchemaPath, strModule, strFunctionName, strErrorMessage) = True Then
                ' The request validator can return True and still leave a message, so the message
                ' is tested before the element check runs. The element check only adds a message
                ' when none exists yet.
                If strErrorMessage.Length = 0 Then
                    WriteToLog(strModule, strFunctionName, "After validating Request XML.", "Info")

                    ' An AddFile element with no child nodes is not thrown here. The message is
                    ' set, the copying block below is skipped, and the response goes through
                    ' validation without any of the request values.
                    If xRequest.eAudio.eAddFile.xmlNode.ChildNodes.Count = 0 Then
                        strErrorMessage = "Request XML does not contain AddFile XML."
                        WriteToLog(strModule, strFunctionName, strErrorMessage, "warn")
                    End If
                End If

                'Read Request XML properties into local variables
                If strErrorMessage.Length = 0 Then

                    With xRequest.eAudio.eAddFile

                        ' Only these six values are taken from the request. strFile is read here,
                        ' but neither branch below puts file content into the response.
                        strDocumentKey = .eDocumentKey.vString
                        strPatientName = .ePatientName.vString
                        strMedicalRecordsNumber = .eMedicalRecordsNumber.vString
                        strFileKey = .eFileKey.vString
                        strFile = .eFile.vString
                        strRunMode = .eRunMode.vString

                    End With


                    ' Any run mode other than exactly Live or Test is forced to Test, for example
                    ' Prod or an empty value. The note goes into eErrorMessage while eErrorStatus
                    ' stays empty, so the caller sees a message next to a success status.
                    If strRunMode <> "Live" And strRunMode <> "Test" Then
                        strErrorMessage = "Run Mode value submitted to the Server is " & strRunMode & ".  This value is invalid and has been set to 'Test.' " & _
                            Format(Now, "yyyy-MM-dd") & " " & Format(Now, "HH:mm:ss:fff")
                        strRunMode = "Test"
                    End If

                    ' The Test and Live branches fill the same seven fields with the same values.
                    ' This method does no file or database work in either mode.
                    If strRunMode = "Test" Then
                        With m_xResponse.eAudio.eAddFile
                            .eDocumentKey.vString = strDocumentKey
                            .ePatientName.vString = strPatientName
                            .eMedicalRecordsNumber.vString = strMedicalRecordsNumber
                            .eFileKey.vString = strFileKey
                            .eRunMode.vString = strRunMode
                            .eErrorStatus.vString = strErrorStatus
                            .eErrorMessage.vString = strErrorMessage
                        End With

                    Else
                        With m_xResponse.eAudio.eAddFile
                            .eDocumentKey.vString = strDocumentKey
                            .ePatientName.vString = strPatientName
                            .eMedicalRecordsNumber.vString = strMedicalRecordsNumber
                            .eFileKey.vString = strFileKey
                            .eRunMode.vString = strRunMode
                            .eErrorStatus.vString = strErrorStatus
                            .eErrorMessage.vString = strErrorMessage
                        End With
                    End If

                End If

            Else
                ' The request failed its schema. Only status 1 and the validator's message are
                ' set, because no request value was read.
                m_xResponse.eAudio.eAddFile.eErrorStatus.vString = "1"
                m_xResponse.eAudio.eAddFile.eErrorMessage.vString = strErrorMessage
            End If

            'Validate Response
            strErrorMessage = ""
            ' strErrorMessage is cleared just above so that only a response schema failure changes
            ' the status here. A request failure or a run-mode warning already copied into the
            ' response stays there.
            m_oCommon.F0020_ValidateResponseXML(m_blnEnableLog, m_oLog, m_xResponse, _
                                        m_strResponseSchemaPath, strModule, strFunctionName, strErrorMessage)

            'If the return XML is invalid then return XML will only show:
            If strErrorMessage.Length > 0 Then
                ' A response schema failure overwrites whatever status and message were already in
                ' the response, including a status 1 from the request check and the run-mode note.
                m_xResponse.eAudio.eAddFile.eErrorStatus.vString = "1"
                m_xResponse.eAudio.eAddFile.eErrorMessage.vString = strErrorMessage
                WriteToLog(strModule, strFunctionName, strErrorMessage, "Info")
            End If

            ' From here the return value is built. GetXmlDOM is evaluated before the Finally block
            ' runs, so the saved response and the returned one show the same state.
            WriteToLog(strModule, strFunctionName, "Before returning Response object.", "Info")

            'Return XML value
            Return m_xResponse.GetXmlDOM

        Catch ex As Exception

            ' The reply text is ex.Message, then the fixed server text, then the current time in
            ' yyyy-MM-dd hh:mm:ss form. The same text goes to the log and into eErrorMessage.
            strErrorMessage = ex.Message & ":::: Technical Error Message (Server): wAudio: " & "." & "  Time Stamp: " & Date.Now.ToString("yyyy-MM-dd hh:mm:ss")

            WriteToLog(strModule, strFunctionName, strErrorMessage, "error")

            ' The Catch block echoes the values read so far. A failure before the request values
            ' were read leaves the key fields empty while status 99 and the message are still set.
            With m_xResponse.eAudio.eAddFile
                .eDocumentKey.vString = strDocumentKey
                .ePatientName.vString = strPatientName
                .eMedicalRecordsNumber.vString = strMedicalRecordsNumber
                .eFileKey.vString = strFileKey
                .eRunMode.vString = strRunMode
                .eErrorStatus.vString = "99"
                .eErrorMessage.vString = strErrorMessage
            End With

            ' This returns the error response. The Finally block still runs afterwards and saves
            ' the response, passing it the technical error text as strErrorMessage.
            Return m_xResponse.GetXmlDOM

        Finally

            'Save Response XML if specified in web.config.
            m_oCommon.F0030_SaveResponseXML(m_blnEnableLog, m_oLog, m_xResponse, strModule, strFunctionName, strErrorMessage)

        End Try

    End Function

    ''' <summary>
    ''' Runs strQuery through QueryExecute against m_arrDatabases. It returns True whenever no
    ''' exception escapes, so True means only that the call did not throw. An exception replaces
    ''' strErrorMessage with ex.Message and gives False. None of the four web methods calls it.
    ''' </summary>
    Private Function dbAddFile(ByVal strDocumentKey As String, ByVal strPatientName As String, ByVal strMedicalRecordsNumber As String, ByVal strFileKey As String, ByVal strFile As String, ByVal strRunMode As String, ByRef intErrorStatus As Integer, ByRef strErrorMessage As String) As Boolean

        Dim strQuery As String = ""
        Try

            strQuery = " Write a SQL Query for perticular transaction."
            m_oCommon.QueryExecute(strQuery, m_arrDatabases, strErrorMessage, "")

            Return True

        Catch ex As Exception
            strErrorMessage = ex.Message
            Return False
        Finally

        End Try

    End Function

#End Region

#Region " AddFiles "
    'AddFiles - Code generated on Tuesday, November 07, 2006
    <WebMethod()> Public Function AddFiles(ByVal Request As XmlDocument) As XmlDocument

        'Declare variables
        Dim strAudioFilesKey As String = ""
        ' As in AddFile, these locals outlive the Try so the Catch block can echo the request
        ' values read before a failure.
        Dim strDocumentKey As String = ""
        Dim strPatientName As String = ""
        Dim strMedicalRecordsNumber As String = ""
        ' This holds the OuterXml of the AudioFiles element's any-content. In Live mode it is the
        ' markup loaded as the job document.
        Dim strAudioFiles As String = ""       'Node
        Dim strAudioFilesNamespace As String = ""
        Dim strRunMode As String = ""
        Dim strErrorStatus As String = ""
        Dim strErrorMessage As String = ""

        'Declare GetRecords Parameters from the 
        Dim strBeginDate As String = ""
        Dim strEndDate As String = ""
        Dim strPage As String = "Forward"
        Dim lngStart As Long = 1
        Dim strType As String = "Execute"
        Dim lngGetRecords As Long = m_lintGetRecords
        Dim blnWithValueCol As Boolean = False
        Dim lngResultRecords As Long = 1
        Dim lngTotalRecords As Long = 1

        ' blnWriteSeedCollection stays True and blnValidateOperator is a constant True, so only
        ' the Nothing test on oSeedParameterCollection decides whether any seeds are copied.
        Dim blnWriteSeedCollection As Boolean = True
        Const blnValidateOperator As Boolean = True
        ' Typed Object, so eSeedCol on it is resolved by late binding at run time. It starts as
        ' Nothing and this method never assigns it, so the seed loops below do not run.
        Dim oSeedParameterCollection As Object = Nothing


        'Variable used in Dispose and WriteToLog
        m_xResponse = New xResponseResponse()
        m_xResponse.xmlDeclaration = solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse.xmlEncodingFormat.eUTF16
        m_xResponse.OutputXML = solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse.xmlOutputFormat.eAttribute

        'Function name used for logging
        Const strFunctionName As String = "AddFiles"

        Try

            'Code generated on Tuesday, November 07, 2006
            Dim xRequest As New xRequestRequest()

            'Validate Request XML 
            If m_oCommon.F0020_ValidateRequestXML(Request, m_blnEnableLog, m_oLog, xRequest, _
                m_strRequestSchemaPath, strModule, strFunctionName, strErrorMessage) = True Then
                ' The numbered progress messages trace the steps in the log when logging is on,
                ' which makes it possible to tell how far a failing call got.
                WriteToLog(strModule, strFunctionName, "002 - Check whether the Request XML contains AddFiles data.", "Info")
                If strErrorMessage.Length = 0 Then

                    WriteToLog(strModule, strFunctionName, "After validating Request XML.  No Error.", "Info")

                    ' Unlike AddFile, a missing AddFiles element leads to the Else branch further
                    ' down, which throws. The caller therefore gets status 99 rather than a
                    ' response with no values.
                    If xRequest.eAudio.eAddFiles.xmlNode.ChildNodes.Count = 0 Then
                        strErrorMessage = "Request XML Does Not Contain AddFiles XML."
                        WriteToLog(strModule, strFunctionName, strErrorMessage, "Warn")
                    End If
                End If

                WriteToLog(strModule, strFunctionName, "003 - If everything is fine then proceed.", "Info")

                'Read Request XML properties into local variables
                If strErrorMessage.Length = 0 Then

                    '-------------------------------------------
                    WriteToLog(strModule, strFunctionName, "003-001 - Read Request - Do Not Change.", "Info")
                    With xRequest.eAudio.eAddFiles

                        strDocumentKey = .eDocumentKey.vString
                        strPatientName = .ePatientName.vString
                        strMedicalRecordsNumber = .eMedicalRecordsNumber.vString
                        ' OuterXml includes the element's own start and end tags, so LoadXML in
                        ' Live mode receives a complete document rooted at that element.
                        strAudioFiles = .eAudioFiles.AnyXMLNode.OuterXml
                        ' The aKey attribute of AudioFiles becomes the last path part for the
                        ' saved job XML, which is why it is checked with IsPlainPathSegment before
                        ' use.
                        strAudioFilesKey = .eAudioFiles.aKey
                        strAudioFilesNamespace = .eAudioFilesNamespace.vString
                        strRunMode = .eRunMode.vString

                    End With
                    '-------------------------------------------

                    '-------------------------------------------
                    WriteToLog(strModule, strFunctionName, "03-002 - Check strRunMode.  Change value if it is not correct.  Do Not Change.", "Info")

                    'RunMode can only be Live or Test.  If it is something other than Live or Test, assign it Test.
                    If strRunMode <> "Live" And strRunMode <> "Test" Then
                        ' Besides warning the caller, this note also stops the query echo in the
                        ' Test branch, because that echo is only written when strErrorMessage is
                        ' empty.
                        strErrorMessage = "Run Mode value submitted to the Server is " & strRunMode & ".  This value is invalid and has been set to 'Test.' " & _
                            Format(Now, "yyyy-MM-dd") & " " & Format(Now, "HH:mm:ss:fff")
                        strRunMode = "Test"
                    End If
                    '-------------------------------------------

                    '-------------------------------------------
                    WriteToLog(strModule, strFunctionName, "003-003 - Test Mode", "Info")
                    ' Test mode writes nothing to disk. It echoes the request values and, when
                    ' there is no message, the fixed query values. The AudioFiles content itself
                    ' is not echoed.
                    If strRunMode = "Test" Then
                        With m_xResponse.eAudio.eAddFiles
                            '-----------------------
                            .eDocumentKey.vString = strDocumentKey
                            .ePatientName.vString = strPatientName
                            .eMedicalRecordsNumber.vString = strMedicalRecordsNumber
                            .eAudioFilesNamespace.vString = strAudioFilesNamespace
                            .eRunMode.vString = strRunMode
                            .eErrorStatus.vString = strErrorStatus
                            .eErrorMessage.vString = strErrorMessage
                            '-----------------------

                            '-----------------------
                            'GetRecords and Query from the Request XML
                            If strErrorMessage.Length = 0 Then

                                ' All writes in this block go to the response's query element. The
                                ' checks on empty dates, empty Page and a non-positive Start keep
                                ' those optional elements out when their values are blank.
                                With .eQuery.eResponse

                                    'Query Element: GetRecords
                                    'eGetRecords Element: BeginDate
                                    If strBeginDate.Length > 0 Then
                                        .eBeginDate.vDate = strBeginDate
                                    End If

                                    'eGetRecords Element: EndDate
                                    If strEndDate.Length > 0 Then
                                        .eEndDate.vDate = strEndDate
                                    End If

                                    'eGetRecords Element: GetRecords
                                    .eGetRecords.vPositiveInteger = lngGetRecords

                                    'eGetRecords Element: Page
                                    If strPage.Length > 0 Then
                                        .ePage.vEnumeration = strPage
                                    End If

                                    'eGetRecords Element: ResultRecords 
                                    .eResultRecords.vInteger = lngResultRecords

                                    'eGetRecords Element: Start
                                    If lngStart > 0 Then
                                        .eStart.vPositiveInteger = lngStart
                                    End If

                                    'eGetRecords Element: TotalRecords
                                    .eTotalRecords.vInteger = lngTotalRecords

                                    'eGetRecords Element: Type
                                    .eType.vEnumeration = strType

                                    'eGetRecords Element: SeedCol
                                    'Not Back-end Mode
                                    If blnWriteSeedCollection = True Then
                                        ' Both flags are True at this point, so the branch is
                                        ' decided only by whether a seed collection exists.
                                        If blnValidateOperator = True Then
                                            'If not data type element then
                                            If Not oSeedParameterCollection Is Nothing Then
                                                ' Each source seed adds one new empty seed to the
                                                ' response, then copies only the first filled
                                                ' criterion, in the order BeginsWith, Contains,
                                                ' DateRange, Exact. For example, a seed with both
                                                ' Contains and Exact filled gets only Contains, and
                                                ' a seed with none filled stays empty.
                                                For Each xSeed As solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse.xQuerySeed In oSeedParameterCollection.eSeedCol
                                                    With .eSeeds.eSeedCol.AddObject(New solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse.xQuerySeed, "")
                                                        ' A criterion counts as filled when its XML node has
                                                        ' at least one child node. Name, value and
                                                        ' conjunction are copied together, or dates instead
                                                        ' of a value for DateRange.
                                                        If xSeed.eBeginsWith.xmlNode.ChildNodes.Count > 0 Then
                                                            .eBeginsWith.eName.vString = xSeed.eBeginsWith.eName.vString
                                                            .eBeginsWith.eValue.vString = xSeed.eBeginsWith.eValue.vString
                                                            .eBeginsWith.aConjunction = xSeed.eBeginsWith.aConjunction
                                                            'If Data Type Element Node
                                                        ElseIf xSeed.eContains.xmlNode.ChildNodes.Count > 0 Then
                                                            .eContains.eName.vString = xSeed.eContains.eName.vString
                                                            .eContains.eValue.vString = xSeed.eContains.eValue.vString
                                                            .eContains.aConjunction = xSeed.eContains.aConjunction
                                                            'If Data Type Element Node
                                                        ElseIf xSeed.eDateRange.xmlNode.ChildNodes.Count > 0 Then
                                                            .eDateRange.eName.vString = xSeed.eDateRange.eName.vString
                                                            .eDateRange.eBeginDate.vDate = xSeed.eDateRange.eBeginDate.vDate
                                                            .eDateRange.eEndDate.vDate = xSeed.eDateRange.eEndDate.vDate
                                                            .eDateRange.aConjunction = xSeed.eDateRange.aConjunction
                                                            'If Data Type Element Node
                                                        ElseIf xSeed.eExact.xmlNode.ChildNodes.Count > 0 Then
                                                            .eExact.eName.vString = xSeed.eExact.eName.vString
                                                            .eExact.eValue.vString = xSeed.eExact.eValue.vString
                                                            .eExact.aConjunction = xSeed.eExact.aConjunction
                                                        End If
                                                    End With
                                                Next
                                            End If
                                        End If
                                    End If


                                End With
                            End If
                            '-----------------------
                        End With
                        '-------------------------------------------
                    Else
                        '-------------------------------------------
                        WriteToLog(strModule, strFunctionName, "003-004 - Live Mode - Beginning Custom Code. Run Mode = Live.", "Info")

                        '---------------------------------------------
                        'Creating and saving Job XML.
                        '---------------------------------------------
                        'Loading the Job XML
                        '---------------------------------------------
                        WriteToLog(strModule, strFunctionName, "Start Saving Job XML", "Info")
                        ' The job document is built from the AudioFiles markup, with False as the
                        ' second LoadXML argument. A load failure is logged and rethrown with its
                        ' stack trace in the text, so the outer Catch returns status 99 carrying
                        ' that detail.
                        Dim oJob As New xJobJob
                        Try
                            oJob.LoadXML(strAudioFiles, False)
                        Catch oE As Exception
                            strErrorMessage = "Loading Job XML Failed. " & "Error: " & oE.Message & " :: " & "StackTrace: " & oE.StackTrace
                            WriteToLog(strModule, strFunctionName, strErrorMessage, "Error")
                            Throw New Exception(strErrorMessage)
                        End Try

                        'Save the JOB file in the source or drt directory before processing it.
                        If Not IsPlainPathSegment(strDocumentKey) OrElse Not IsPlainPathSegment(strAudioFilesKey) Then
                            strErrorMessage = "Saving Job XML Failed. Error: DocumentKey or AudioFiles Key is not a valid file name."
                            WriteToLog(strModule, strFunctionName, strErrorMessage, "Error")
                            Throw New Exception(strErrorMessage)
                        End If
                        Try
                            ' The value returned by CreateDirectory is the path the job is saved
                            ' to. The log line below calls CreateDirectory again with the same
                            ' arguments, so it runs twice for one save.
                            oJob.Save(m_oCoreAudio.CreateDirectory(m_strInboxRemote, strDocumentKey, strAudioFilesKey))
                            WriteToLog(strModule, strFunctionName, "Job XML Saved to Path: " & m_oCoreAudio.CreateDirectory(m_strInboxRemote, strDocumentKey, strAudioFilesKey), "Info")
                        Catch oE As Exception
                            strErrorMessage = "Saving Job XML Failed. " & "Error: " & oE.Message & " :: " & "StackTrace: " & oE.StackTrace
                            WriteToLog(strModule, strFunctionName, strErrorMessage, "Error")
                            Throw New Exception(strErrorMessage)
                        End Try
                        '--------------------------------------------
                        WriteToLog(strModule, strFunctionName, "Start Extracting Audio Files.  Getting Audio Files Count", "Info")
                        Dim intAudioFilesCount As Long
                        ' The count decides the branch below. Zero audio files ends in a thrown
                        ' error after the job XML has already been saved to the inbox.
                        intAudioFilesCount = oJob.eAudioFiles.eAudioFileCol.Count
                        WriteToLog(strModule, strFunctionName, "Total Audio Files:" & intAudioFilesCount.ToString, "Info")

                        '---------------------------------------------
                        If Not oJob Is Nothing AndAlso intAudioFilesCount > 0 Then
                            ' Files are written one at a time. If any ID check, path step or save
                            ' fails, the loop throws, and the job XML plus any files written
                            ' before it stay in the inbox.
                            For Each xAudioFile As solraTra.Medical_Surgery_OperativeNote_Test01_BuildingBlocks_Job.v01.xAudioFilesAudioFile In oJob.eAudioFiles.eAudioFileCol
                                Dim strSrcFilePath As String = ""
                                ' The ID becomes a file name, so it gets the same check as the
                                ' keys. An empty ID passes the check and produces the name .wav.
                                If Not IsPlainPathSegment(xAudioFile.eID.vString) Then
                                    strErrorMessage = "Cannot Create Directory. Error: Audio File ID is not a valid file name."
                                    WriteToLog(strModule, strFunctionName, strErrorMessage, "Error")
                                    Throw New Exception(strErrorMessage)
                                End If
                                Try
                                    ' Each audio file goes under the document key with its ID plus
                                    ' .wav, so ID A17 gives A17.wav. Unlike the job XML path, this
                                    ' path does not include the AudioFiles key.
                                    strSrcFilePath = m_oCoreAudio.CreateDirectory(m_strInboxRemote, strDocumentKey, xAudioFile.eID.vString & ".wav")
                                Catch ex As Exception
                                    ' If CreateDirectory throws, strSrcFilePath is still empty, so
                                    ' this message shows an empty file path.
                                    strErrorMessage = "Cannot Create Directory at FilePath: " & strSrcFilePath & ". Error: " & ex.Message & " :: " & "StackTrace: " & ex.StackTrace
                                    WriteToLog(strModule, strFunctionName, strErrorMessage, "Error")
                                    Throw New Exception(strErrorMessage)
                                End Try

                                ' eFile carries the audio as base64 text, which is passed with the
                                ' path built above to SaveBase64AsAudioFile.
                                Dim strBase64 As String = xAudioFile.eFile.vString
                                Try
                                    m_oCoreAudio.SaveBase64AsAudioFile(strBase64, strSrcFilePath)
                                    WriteToLog(strModule, strFunctionName, "Audio Save Path :" & strSrcFilePath, "Info")
                                Catch ex As Exception
                                    strErrorMessage = "Error in SaveBase64AsAudioFile. " & "Error: " & ex.Message & " :: " & "StackTrace: " & ex.StackTrace
                                    WriteToLog(strModule, strFunctionName, strErrorMessage, "Error")
                                    Throw New Exception(strErrorMessage)
                                End Try
                            Next
                        Else
                            ' This is a thrown error, not a status 88. The caller gets status 99
                            ' with this text, and the job XML saved earlier stays in place.
                            strErrorMessage = "Zero Audio Files to Save."
                            WriteToLog(strModule, strFunctionName, strErrorMessage, "Error")
                            Throw New Exception(strErrorMessage)
                        End If

                        ' In the Live branch every failure above throws, and the run mode is
                        ' exactly Live, so no run-mode note is added. strErrorMessage is therefore
                        ' always empty here, the status goes out empty, and the query echo below
                        ' is always written.
                        WriteToLog(strModule, strFunctionName, "End Custom Code", "Info")
                        '-------------------------------------------
                        With m_xResponse.eAudio.eAddFiles
                            '-----------------------
                            .eDocumentKey.vString = strDocumentKey
                            .ePatientName.vString = strPatientName
                            .eMedicalRecordsNumber.vString = strMedicalRecordsNumber
                            .eAudioFilesNamespace.vString = strAudioFilesNamespace
                            .eRunMode.vString = strRunMode
                            .eErrorStatus.vString = strErrorStatus
                            .eErrorMessage.vString = strErrorMessage
                            '-----------------------

                            '-----------------------
                            'GetRecords and Query from the Request XML
                            If strErrorMessage.Length = 0 Then

                                ' Same query echo as in Test mode, built from the fixed locals
                                ' and, if a seed collection were set, its seeds.
                                With .eQuery.eResponse

                                    'Query Element: GetRecords
                                    'eGetRecords Element: BeginDate
                                    If strBeginDate.Length > 0 Then
                                        .eBeginDate.vDate = strBeginDate
                                    End If

                                    'eGetRecords Element: EndDate
                                    If strEndDate.Length > 0 Then
                                        .eEndDate.vDate = strEndDate
                                    End If

                                    'eGetRecords Element: GetRecords
                                    .eGetRecords.vPositiveInteger = lngGetRecords

                                    'eGetRecords Element: Page
                                    If strPage.Length > 0 Then
                                        .ePage.vEnumeration = strPage
                                    End If

                                    'eGetRecords Element: ResultRecords 
                                    .eResultRecords.vInteger = lngResultRecords

                                    'eGetRecords Element: Start
                                    If lngStart > 0 Then
                                        .eStart.vPositiveInteger = lngStart
                                    End If

                                    'eGetRecords Element: TotalRecords
                                    .eTotalRecords.vInteger = lngTotalRecords

                                    'eGetRecords Element: Type
                                    .eType.vEnumeration = strType

                                    'eGetRecords Element: SeedCol
                                    'Not Back-end Mode
                                    If blnWriteSeedCollection = True Then
                                        If blnValidateOperator = True Then
                                            'If not data type element then
                                            If Not oSeedParameterCollection Is Nothing Then
                                                For Each xSeed As solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse.xQuerySeed In oSeedParameterCollection.eSeedCol
                                                    With .eSeeds.eSeedCol.AddObject(New solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse.xQuerySeed, "")
                                                        If xSeed.eBeginsWith.xmlNode.ChildNodes.Count > 0 Then
                                                            .eBeginsWith.eName.vString = xSeed.eBeginsWith.eName.vString
                                                            .eBeginsWith.eValue.vString = xSeed.eBeginsWith.eValue.vString
                                                            .eBeginsWith.aConjunction = xSeed.eBeginsWith.aConjunction
                                                            'If Data Type Element Node
                                                        ElseIf xSeed.eContains.xmlNode.ChildNodes.Count > 0 Then
                                                            .eContains.eName.vString = xSeed.eContains.eName.vString
                                                            .eContains.eValue.vString = xSeed.eContains.eValue.vString
                                                            .eContains.aConjunction = xSeed.eContains.aConjunction
                                                            'If Data Type Element Node
                                                        ElseIf xSeed.eDateRange.xmlNode.ChildNodes.Count > 0 Then
                                                            .eDateRange.eName.vString = xSeed.eDateRange.eName.vString
                                                            .eDateRange.eBeginDate.vDate = xSeed.eDateRange.eBeginDate.vDate
                                                            .eDateRange.eEndDate.vDate = xSeed.eDateRange.eEndDate.vDate
                                                            .eDateRange.aConjunction = xSeed.eDateRange.aConjunction
                                                            'If Data Type Element Node
                                                        ElseIf xSeed.eExact.xmlNode.ChildNodes.Count > 0 Then
                                                            .eExact.eName.vString = xSeed.eExact.eName.vString
                                                            .eExact.eValue.vString = xSeed.eExact.eValue.vString
                                                            .eExact.aConjunction = xSeed.eExact.aConjunction
                                                        End If
                                                    End With
                                                Next
                                            End If
                                        End If
                                    End If


                                End With
                            End If
                            '-----------------------
                        End With
                        '-------------------------------------------
                    End If
                    '-------------------------------------------
                Else
                    ' Reached when the request passed its schema but the validator left a message
                    ' or the AddFiles element was empty. Throwing sends it through Catch, so the
                    ' reply has status 99 and the message followed by the server text.
                    WriteToLog(strModule, strFunctionName, "003 - Error: " & strErrorMessage, "Info")
                    Throw New Exception(strErrorMessage)
                End If

            Else
                ' The request failed its schema. Status 1 and the validator's message are set, and
                ' response validation still runs afterwards.
                m_xResponse.eAudio.eAddFiles.eErrorStatus.vString = "1"
                m_xResponse.eAudio.eAddFiles.eErrorMessage.vString = strErrorMessage
            End If


            'Validate Response
            strErrorMessage = ""
            ' The response is validated in every path that did not throw, including the status 1
            ' path above.
            m_oCommon.F0020_ValidateResponseXML(m_blnEnableLog, m_oLog, m_xResponse, _
                                        m_strResponseSchemaPath, strModule, strFunctionName, strErrorMessage)

            'If the return XML is invalid then return XML will only show:
            If strErrorMessage.Length > 0 Then
                ' A response schema failure replaces any status and message set so far with status
                ' 1 and the validator's message.
                m_xResponse.eAudio.eAddFiles.eErrorStatus.vString = "1"
                m_xResponse.eAudio.eAddFiles.eErrorMessage.vString = strErrorMessage
                WriteToLog(strModule, strFunctionName, strErrorMessage, "Error")
            End If

            WriteToLog(strModule, strFunctionName, "Before returning Response object.", "Info")

            'Return XML value
            Return m_xResponse.GetXmlDOM

        Catch ex As Exception

            ' The reply text is the exception message, the fixed server text and a timestamp.
            ' Exceptions thrown by the Live steps already carry their own prefixes, so both appear
            ' in the reply.
            strErrorMessage = ex.Message & _
            ":::: Technical Error Message (Server): wAudio: " & "." & "  Time Stamp: " & Date.Now.ToString("yyyy-MM-dd hh:mm:ss")
            WriteToLog(strModule, strFunctionName, strErrorMessage, "error")

            ' The key fields read before the failure are echoed. The job markup itself is not
            ' returned.
            With m_xResponse.eAudio.eAddFiles
                .eDocumentKey.vString = strDocumentKey
                .ePatientName.vString = strPatientName
                .eMedicalRecordsNumber.vString = strMedicalRecordsNumber
                .eAudioFilesNamespace.vString = strAudioFilesNamespace
                .eRunMode.vString = strRunMode
                .eErrorStatus.vString = "99"
                .eErrorMessage.vString = strErrorMessage
            End With

            ' The Finally block still runs after this return and saves the error response.
            Return m_xResponse.GetXmlDOM

        Finally

            'Save Response XML if specified in web.config.
            m_oCommon.F0030_SaveResponseXML(m_blnEnableLog, m_oLog, m_xResponse, strModule, strFunctionName, strErrorMessage)

        End Try

    End Function

    ''' <summary>
    ''' Accepts a name only if it can stand as a single file or folder name. Nothing or empty
    ''' returns True. A name made only of dots and spaces, such as .. or " . ", returns False.
    ''' Otherwise any character from Path.GetInvalidFileNameChars makes it False; on Windows that
    ''' set includes both slash characters.
    ''' </summary>
    Private Function IsPlainPathSegment(ByVal strName As String) As Boolean
        If String.IsNullOrEmpty(strName) Then Return True
        ' Trimming dots and spaces catches the names that would point at the current or parent
        ' folder. For example, ..\data trims to \data, passes this test, and then fails the next
        ' one because of the backslash.
        If strName.Trim("."c, " "c).Length = 0 Then Return False
        Return strName.IndexOfAny(System.IO.Path.GetInvalidFileNameChars()) < 0
    End Function

    ''' <summary>
    ''' Same pattern as dbAddFile: the query runs through QueryExecute against m_arrDatabases. True
    ''' means no exception escaped, and an exception gives False with ex.Message in strErrorMessage.
    ''' AddFiles does not call it.
    ''' </summary>
    Private Function dbAddFiles(ByVal strDocumentKey As String, ByVal strPatientName As String, ByVal strMedicalRecordsNumber As String, ByVal strAudioFiles As String, ByVal strAudioFilesNamespace As String, ByVal strRunMode As String, ByRef intErrorStatus As Integer, ByRef strErrorMessage As String) As Boolean

        Dim strQuery As String = ""
        Try

            strQuery = " Write a SQL Query for perticular transaction."
            m_oCommon.QueryExecute(strQuery, m_arrDatabases, strErrorMessage, "")

            Return True

        Catch ex As Exception
            strErrorMessage = ex.Message
            Return False
        Finally

        End Try

    End Function

#End Region

#Region " GetFile "
    'GetFile - Code generated on Tuesday, November 07, 2006
    <WebMethod()> Public Function GetFile(ByVal Request As XmlDocument) As XmlDocument

        'Declare variables
        Dim strDocumentKey As String = ""
        ' Kept outside the Try so the Catch block can echo the request values read before a
        ' failure.
        Dim strPatientName As String = ""
        Dim strMedicalRecordsNumber As String = ""
        Dim strFileKey As String = ""
        ' strFile is never filled from the request or from disk, so eFile goes out empty in both
        ' run modes and in the Catch response.
        Dim strFile As String = ""
        Dim strRunMode As String = ""
        Dim strErrorStatus As String = ""
        Dim strErrorMessage As String = ""


        'Variable used in Dispose and WriteToLog
        m_xResponse = New xResponseResponse()
        m_xResponse.xmlDeclaration = solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse.xmlEncodingFormat.eUTF16
        m_xResponse.OutputXML = solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse.xmlOutputFormat.eAttribute

        'Function name used for logging
        Const strFunctionName As String = "GetFile"

        Try

            'Code generated on Tuesday, November 07, 2006
            Dim xRequest As New xRequestRequest()

            'Validate XML 
            If m_oCommon.F0020_ValidateRequestXML(Request, m_blnEnableLog, m_oLog, xRequest, _
                m_strRequestSchemaPath, strModule, strFunctionName, strErrorMessage) = True Then
                ' The request validator may return True with a message, so the message is tested
                ' before the element check.
                If strErrorMessage.Length = 0 Then
                    WriteToLog(strModule, strFunctionName, "After validating Request XML.", "Info")

                    ' As in AddFile, an empty GetFile element is not thrown. Copying is skipped,
                    ' and the response carries none of the request values.
                    If xRequest.eAudio.eGetFile.xmlNode.ChildNodes.Count = 0 Then
                        strErrorMessage = "Request XML does not contain GetFile XML."
                        WriteToLog(strModule, strFunctionName, strErrorMessage, "warn")
                    End If
                End If

                'Read Request XML properties into local variables
                If strErrorMessage.Length = 0 Then

                    With xRequest.eAudio.eGetFile

                        strDocumentKey = .eDocumentKey.vString
                        strPatientName = .ePatientName.vString
                        strMedicalRecordsNumber = .eMedicalRecordsNumber.vString
                        strFileKey = .eFileKey.vString
                        strRunMode = .eRunMode.vString

                    End With

                    ' Any value other than exactly Live or Test becomes Test. The note travels in
                    ' eErrorMessage with an empty status.
                    If strRunMode <> "Live" And strRunMode <> "Test" Then
                        strErrorMessage = "Run Mode value submitted to the Server is " & strRunMode & ".  This value is invalid and has been set to 'Test.' " & _
                            Format(Now, "yyyy-MM-dd") & " " & Format(Now, "HH:mm:ss:fff")
                        strRunMode = "Test"
                    End If

                    ' Both branches copy the same eight fields with the same values. Live mode
                    ' reads no file in this method.
                    If strRunMode = "Test" Then
                        With m_xResponse.eAudio.eGetFile
                            .eDocumentKey.vString = strDocumentKey
                            .ePatientName.vString = strPatientName
                            .eMedicalRecordsNumber.vString = strMedicalRecordsNumber
                            .eFileKey.vString = strFileKey
                            .eFile.vString = strFile
                            .eRunMode.vString = strRunMode
                            .eErrorStatus.vString = strErrorStatus
                            .eErrorMessage.vString = strErrorMessage
                        End With

                    Else
                        With m_xResponse.eAudio.eGetFile
                            .eDocumentKey.vString = strDocumentKey
                            .ePatientName.vString = strPatientName
                            .eMedicalRecordsNumber.vString = strMedicalRecordsNumber
                            .eFileKey.vString = strFileKey
                            .eFile.vString = strFile
                            .eRunMode.vString = strRunMode
                            .eErrorStatus.vString = strErrorStatus
                            .eErrorMessage.vString = strErrorMessage
                        End With
                    End If

                End If

            Else
                ' The request failed its schema. Only status 1 and the validator's message are
                ' set.
                m_xResponse.eAudio.eGetFile.eErrorStatus.vString = "1"
                m_xResponse.eAudio.eGetFile.eErrorMessage.vString = strErrorMessage
            End If

            'Validate Response
            strErrorMessage = ""
            m_oCommon.F0020_ValidateResponseXML(m_blnEnableLog, m_oLog, m_xResponse, _
                                        m_strResponseSchemaPath, strModule, strFunctionName, strErrorMessage)

            'If the return XML is invalid then return XML will only show:
            If strErrorMessage.Length > 0 Then
                ' A response schema failure overwrites the status and message, including the
                ' run-mode note.
                m_xResponse.eAudio.eGetFile.eErrorStatus.vString = "1"
                m_xResponse.eAudio.eGetFile.eErrorMessage.vString = strErrorMessage
                WriteToLog(strModule, strFunctionName, strErrorMessage, "error")
            End If

            WriteToLog(strModule, strFunctionName, "Before returning Response object.", "Info")

            'Return XML value
            Return m_xResponse.GetXmlDOM

        Catch ex As Exception

            ' The reply text is the exception message, the fixed server text and a timestamp. It
            ' goes to both the log and eErrorMessage.
            strErrorMessage = ex.Message & ":::: Technical Error Message (Server): wAudio: " & "." & "  Time Stamp: " & Date.Now.ToString("yyyy-MM-dd hh:mm:ss")

            WriteToLog(strModule, strFunctionName, strErrorMessage, "error")

            With m_xResponse.eAudio.eGetFile
                .eDocumentKey.vString = strDocumentKey
                .ePatientName.vString = strPatientName
                .eMedicalRecordsNumber.vString = strMedicalRecordsNumber
                .eFileKey.vString = strFileKey
                .eFile.vString = strFile
                .eRunMode.vString = strRunMode
                .eErrorStatus.vString = "99"
                .eErrorMessage.vString = strErrorMessage
            End With

            ' The Finally block saves this error response after the return value has been built.
            Return m_xResponse.GetXmlDOM

        Finally

            'Save Response XML if specified in web.config.
            m_oCommon.F0030_SaveResponseXML(m_blnEnableLog, m_oLog, m_xResponse, strModule, strFunctionName, strErrorMessage)

        End Try

    End Function

    ''' <summary>
    ''' Same pattern as the other db helpers. It returns True unless an exception escapes, in which
    ''' case it returns False with ex.Message. GetFile does not call it.
    ''' </summary>
    Private Function dbGetFile(ByVal strDocumentKey As String, ByVal strPatientName As String, ByVal strMedicalRecordsNumber As String, ByVal strFileKey As String, ByVal strRunMode As String, ByRef intErrorStatus As Integer, ByRef strErrorMessage As String) As Boolean

        Dim strQuery As String = ""
        Try

            strQuery = " Write a SQL Query for perticular transaction."
            m_oCommon.QueryExecute(strQuery, m_arrDatabases, strErrorMessage, "")

            Return True

        Catch ex As Exception
            strErrorMessage = ex.Message
            Return False
        Finally

        End Try

    End Function

#End Region

#Region " GetFiles "
    'GetFiles - Code generated on Tuesday, November 07, 2006
    <WebMethod()> Public Function GetFiles(ByVal Request As XmlDocument) As XmlDocument

        'Declare variables
        Dim strDocumentKey As String = ""
        ' Kept outside the Try so the Catch block can echo the request values read before a
        ' failure.
        Dim strPatientName As String = ""
        Dim strMedicalRecordsNumber As String = ""
        ' This stays empty unless the Live outbox read succeeds. If it is still empty when the
        ' response is built, a placeholder node replaces it.
        Dim strAudioFiles As String = ""
        Dim strAudioFilesNamespace As String = ""
        Dim strRunMode As String = ""
        Dim strErrorStatus As String = ""
        Dim strErrorMessage As String = ""

        'Declare GetRecords Parameters from the 
        Dim strBeginDate As String = ""
        Dim strEndDate As String = ""
        Dim strPage As String = "Forward"
        Dim lngStart As Long = 1
        Dim strType As String = "Execute"
        Dim lngGetRecords As Long = m_lintGetRecords
        Dim blnWithValueCol As Boolean = False
        Dim lngResultRecords As Long = 1
        Dim lngTotalRecords As Long = 1

        Dim blnWriteSeedCollection As Boolean = True
        Const blnValidateOperator As Boolean = True
        ' Typed Object and never assigned in this method, so the late-bound seed loops below do
        ' not run.
        Dim oSeedParameterCollection As Object = Nothing


        'Variable used in Dispose and WriteToLog
        m_xResponse = New xResponseResponse()
        m_xResponse.xmlDeclaration = solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse.xmlEncodingFormat.eUTF16
        m_xResponse.OutputXML = solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse.xmlOutputFormat.eAttribute

        'Function name used for logging
        Const strFunctionName As String = "GetFiles"

        Try

            'Code generated on Tuesday, November 07, 2006
            Dim xRequest As New xRequestRequest()

            'Validate Request XML 
            If m_oCommon.F0020_ValidateRequestXML(Request, m_blnEnableLog, m_oLog, xRequest, _
                m_strRequestSchemaPath, strModule, strFunctionName, strErrorMessage) = True Then
                WriteToLog(strModule, strFunctionName, "002 - Check whether the Request XML contains AddFiles data.", "Info")
                If strErrorMessage.Length = 0 Then

                    WriteToLog(strModule, strFunctionName, "After validating Request XML.  No Error.", "Info")

                    ' A missing GetFiles element leads to the throwing Else branch further down,
                    ' so the caller gets status 99.
                    If xRequest.eAudio.eGetFiles.xmlNode.ChildNodes.Count = 0 Then
                        strErrorMessage = "Request XML Does Not Contain GetFiles XML."
                        WriteToLog(strModule, strFunctionName, strErrorMessage, "Warn")
                    End If
                End If

                WriteToLog(strModule, strFunctionName, "003 - If everything is fine then proceed.", "Info")

                'Read Request XML properties into local variables
                If strErrorMessage.Length = 0 Then
                    '-------------------------------------------
                    With xRequest.eAudio.eGetFiles

                        ' Only these five values come from the request. AudioFiles is produced by
                        ' the server, not read from the request.
                        strDocumentKey = .eDocumentKey.vString
                        strPatientName = .ePatientName.vString
                        strMedicalRecordsNumber = .eMedicalRecordsNumber.vString
                        strAudioFilesNamespace = .eAudioFilesNamespace.vString
                        strRunMode = .eRunMode.vString

                    End With
                    '-------------------------------------------

                    '-------------------------------------------
                    WriteToLog(strModule, strFunctionName, "03-002 - Check strRunMode.  Change value if it is not correct.  Do Not Change.", "Info")

                    'RunMode can only be Live or Test.  If it is something other than Live or Test, assign it Test.
                    If strRunMode <> "Live" And strRunMode <> "Test" Then
                        ' Any value other than exactly Live or Test becomes Test, and the note
                        ' then also stops the query echo below.
                        strErrorMessage = "Run Mode value submitted to the Server is " & strRunMode & ".  This value is invalid and has been set to 'Test.' " & _
                            Format(Now, "yyyy-MM-dd") & " " & Format(Now, "HH:mm:ss:fff")
                        strRunMode = "Test"
                    End If
                    '-------------------------------------------
                    WriteToLog(strModule, strFunctionName, "003-003 - Test Mode", "Info")
                    '-------------------------------------------
                    If strRunMode = "Test" Then
                        ' Test mode sets AudioFiles to a fixed sample node and never touches the
                        ' outbox or the archive.
                        With m_xResponse.eAudio.eGetFiles

                            '-----------------------
                            .eDocumentKey.vString = strDocumentKey
                            .ePatientName.vString = strPatientName
                            .eMedicalRecordsNumber.vString = strMedicalRecordsNumber
                            'If an element is Any, AnyURI, and NCName, it must have "Any" added to the end of it to add an XML string
                            .eAudioFiles.AnyXMLString = "<Sample>AudioFiles</Sample>"
                            .eAudioFilesNamespace.vString = strAudioFilesNamespace
                            .eRunMode.vString = strRunMode
                            .eErrorStatus.vString = strErrorStatus
                            .eErrorMessage.vString = strErrorMessage
                            '-----------------------

                            '-----------------------
                            'Return GetRecords and Query from the Request XK or XML
                            If strErrorMessage.Length = 0 Then

                                ' All writes in this block go to the response's query element.
                                ' Blank dates and Page and a non-positive Start are left out.
                                With .eQuery.eResponse

                                    'eGetRecords Element: BeginDate
                                    If strBeginDate.Length > 0 Then
                                        .eBeginDate.vDate = strBeginDate
                                    End If

                                    'eGetRecords Element: EndDate
                                    If strEndDate.Length > 0 Then
                                        .eEndDate.vDate = strEndDate
                                    End If

                                    'eGetRecords Element: GetRecords
                                    .eGetRecords.vPositiveInteger = lngGetRecords

                                    'eGetRecords Element: Page
                                    If strPage.Length > 0 Then
                                        .ePage.vEnumeration = strPage
                                    End If

                                    'eGetRecords Element: ResultRecords 
                                    .eResultRecords.vInteger = lngResultRecords

                                    'eGetRecords Element: Start
                                    If lngStart > 0 Then
                                        .eStart.vPositiveInteger = lngStart
                                    End If

                                    'eGetRecords Element: TotalRecords
                                    .eTotalRecords.vInteger = lngTotalRecords

                                    'eGetRecords Element: Type
                                    .eType.vEnumeration = strType

                                    'eGetRecords Element: SeedCol
                                    'Not Back-end Mode
                                    If blnWriteSeedCollection = True Then
                                        If blnValidateOperator = True Then
                                            'If not data type element then
                                            If Not oSeedParameterCollection Is Nothing Then
                                                ' Each source seed gets one new response seed, and
                                                ' only its first filled criterion is copied, in the
                                                ' order BeginsWith, Contains, DateRange, Exact.
                                                For Each xSeed As solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse.xQuerySeed In oSeedParameterCollection.eSeedCol
                                                    With .eSeeds.eSeedCol.AddObject(New solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse.xQuerySeed, "")
                                                        If xSeed.eBeginsWith.xmlNode.ChildNodes.Count > 0 Then
                                                            .eBeginsWith.eName.vString = xSeed.eBeginsWith.eName.vString
                                                            .eBeginsWith.eValue.vString = xSeed.eBeginsWith.eValue.vString
                                                            .eBeginsWith.aConjunction = xSeed.eBeginsWith.aConjunction
                                                            'If Data Type Element Node
                                                        ElseIf xSeed.eContains.xmlNode.ChildNodes.Count > 0 Then
                                                            .eContains.eName.vString = xSeed.eContains.eName.vString
                                                            .eContains.eValue.vString = xSeed.eContains.eValue.vString
                                                            .eContains.aConjunction = xSeed.eContains.aConjunction
                                                            'If Data Type Element Node
                                                        ElseIf xSeed.eDateRange.xmlNode.ChildNodes.Count > 0 Then
                                                            .eDateRange.eName.vString = xSeed.eDateRange.eName.vString
                                                            .eDateRange.eBeginDate.vDate = xSeed.eDateRange.eBeginDate.vDate
                                                            .eDateRange.eEndDate.vDate = xSeed.eDateRange.eEndDate.vDate
                                                            .eDateRange.aConjunction = xSeed.eDateRange.aConjunction
                                                            'If Data Type Element Node
                                                        ElseIf xSeed.eExact.xmlNode.ChildNodes.Count > 0 Then
                                                            .eExact.eName.vString = xSeed.eExact.eName.vString
                                                            .eExact.eValue.vString = xSeed.eExact.eValue.vString
                                                            .eExact.aConjunction = xSeed.eExact.aConjunction
                                                        End If
                                                    End With
                                                Next
                                            End If
                                        End If
                                    End If


                                End With
                            End If
                            '-----------------------
                        End With
                        '-------------------------------------------
                    Else
                        '-------------------------------------------

                        '---------------------------------------------
                        WriteToLog(strModule, strFunctionName, "003-004 - Live Mode - Beginning Custom Code. Run Mode = Live.", "Info")

                        '---------------------------------------------
                        'Creating the Audio Files XML from the remote outbox.
                        '---------------------------------------------
                        WriteToLog(strModule, strFunctionName, "Begin Creating Audio Files XML.", "Info")
                        ' The outbox path is logged before the read, so a failing read can be
                        ' matched to the folder it used.
                        WriteToLog(strModule, strFunctionName, "OutboxRemote: " & m_strOutboxRemote, "Info")
                        Dim strLog As String = ""
                        Dim blnAudioFiles As Boolean = False
                        Dim intAudioFilesCount As Integer = 0
                        Dim strXMLErrorMessage As String = ""
                        Dim xAudioFilesAudioFiles As solraTra.Medical_Surgery_OperativeNote_Test01_BuildingBlocks_AudioFiles.v02.xAudioFilesAudioFiles
                        ' Builds the audio-files document from the outbox. Its strLog,
                        ' blnAudioFiles and strXMLErrorMessage arguments are read after it returns
                        ' to decide whether the document is used and whether the move and archive
                        ' steps run.
                        xAudioFilesAudioFiles = m_oCoreAudio.F00150_GetFiles_Server_Remote_CreateAudioFilesXMLFromRemoteOutbox(m_strOutboxRemote, strLog, blnAudioFiles, strXMLErrorMessage)
                        WriteToLog(strModule, strFunctionName, "F00150_GetFiles_Server_Remote_CreateAudioFilesXMLFromRemoteOutbox - Log: " & strLog, "Info")
                        WriteToLog(strModule, strFunctionName, "End Creating Audio Files XML.", "Info")
                        'Ignore XML if created AudioFiles XML node is empty
                        Dim blnAddAudioFilesToXMLCheckSum As Boolean = True
                        ' An XML error clears the flag and is logged, but it is not copied into
                        ' strErrorMessage. On its own it does not set an error status; the
                        ' empty-result handling below decides that.
                        If strXMLErrorMessage.Length > 0 Then
                            blnAddAudioFilesToXMLCheckSum = False
                            WriteToLog(strModule, strFunctionName, "F00150_GetFiles_Server_Remote_CreateAudioFilesXMLFromRemoteOutbox - Error: " & strXMLErrorMessage, "Error")
                        End If
                        Try
                            ' And binds tighter than AndAlso, so both flags are tested together
                            ' before the Nothing check. The document is used only when there is no
                            ' XML error, the call signalled files and an object came back;
                            ' otherwise strAudioFiles stays empty.
                            If blnAddAudioFilesToXMLCheckSum = True And blnAudioFiles = True AndAlso Not xAudioFilesAudioFiles Is Nothing Then
                                'Checking to see if at least one file in the RemoteOutbox is found

                                strAudioFiles = xAudioFilesAudioFiles.GetXmlDOM.InnerXml
                                'Getting a count of the files in AudioFiles XML
                                intAudioFilesCount = xAudioFilesAudioFiles.eAudioFileCol.Count
                                ' The count is only logged. Neither the response nor any later
                                ' branch uses it.
                                WriteToLog(strModule, strFunctionName, "intAudioFilesCount: " & intAudioFilesCount, "Info")
                            Else
                                WriteToLog(strModule, strFunctionName, "intAudioFilesCount: 0", "Info")
                            End If
                        Catch ex As Exception
                            ' An exception here goes into strErrorMessage and clears the flag, so
                            ' the move and archive steps are skipped. Because strErrorMessage is
                            ' then not empty, the empty-result branch keeps the status empty
                            ' rather than setting 88.
                            strErrorMessage = "F00150_GetFiles_Server_Remote_CreateAudioFilesXMLFromRemoteOutbox - Unhandeled Error: " & ex.Message
                            WriteToLog(strModule, strFunctionName, strErrorMessage, "Error")
                            blnAddAudioFilesToXMLCheckSum = False
                        End Try
                        'Start - Code for archiving and deleting older files
                        '------------------------------------------------------
                        If blnAddAudioFilesToXMLCheckSum = True Then

                            ' Move and archive run whenever the flag is still True. That includes
                            ' the case where the outbox gave no files, because only an XML error
                            ' or an exception clears the flag.
                            WriteToLog(strModule, strFunctionName, "Archive :" & m_bArchive.ToString, "Info")
                            WriteToLog(strModule, strFunctionName, "Move :" & m_bMove.ToString, "Info")
                            WriteToLog(strModule, strFunctionName, "ArchiveCleanUpDays :" & m_strArchiveCleanUpDays, "Info")
                            ' One list is shared by the move and cleanup calls, and its entries
                            ' are logged after each call.
                            Dim oFileList As New ArrayList

                            ' strLog is cleared before the move and again after the move log is
                            ' written. Whenever this block runs, strLog is empty afterwards, so
                            ' the Log:: suffix further down can only carry text from the outbox
                            ' read.
                            strLog = ""
                            If m_bMove = True Then
                                WriteToLog(strModule, strFunctionName, "Start Moving Files", "Info")
                                ' Moves from the outbox to its archive folder and collects entries
                                ' in oFileList, which are logged one per line. The last two
                                ' arguments are passed as 0 and Nothing.
                                m_oCoreAudio.F0030_CoreAudio_MoveFiles(m_strOutboxRemote, m_strOutboxRemoteArchive, strLog, oFileList, 0, Nothing)
                                For Each strFolder As String In oFileList
                                    WriteToLog(strModule, strFunctionName, strFolder, "Info")
                                Next
                                WriteToLog(strModule, strFunctionName, strLog, "Info")
                                strLog = ""
                                WriteToLog(strModule, "GetFiles", "End Moving Files", "Info")
                            End If

                            If m_bArchive = True Then
                                WriteToLog(strModule, strFunctionName, "Start archiving files", "Info")

                                ' A day count of "0", which is also what a missing
                                ' ArchiveCleanUpDays setting produces, skips cleanup. Any other
                                ' value is turned back into an Integer and passed with the archive
                                ' folder.
                                If Not m_strArchiveCleanUpDays = "0" Then
                                    ' oFileList is the same list the move step filled, so the loop
                                    ' below logs those entries again together with anything this
                                    ' call adds.
                                    m_oCoreAudio.F0035_CoreAudio_ArchiveCleanUpDays(m_strOutboxRemoteArchive, CInt(m_strArchiveCleanUpDays), oFileList)
                                    For Each strFolder As String In oFileList
                                        WriteToLog(strModule, strFunctionName, strFolder, "Info")
                                    Next
                                End If

                                WriteToLog(strModule, "GetFiles", "End archiving files", "Info")

                            End If
                        End If
                        ' The Live response is filled whether or not files were found. An empty
                        ' result is handled by the placeholder branch below instead of throwing.
                        With m_xResponse.eAudio.eGetFiles

                            '-----------------------
                            .eDocumentKey.vString = strDocumentKey
                            .ePatientName.vString = strPatientName
                            .eMedicalRecordsNumber.vString = strMedicalRecordsNumber
                            'If an element is Any, AnyURI, and NCName, it must have "Any" added to the end of it to add an XML string
                            'If no Files were found in the outbox then create a dummy node 
                            If String.IsNullOrEmpty(strAudioFiles) Then
                                ' An empty AudioFiles value gets a placeholder node, so the
                                ' any-content element always has content. Status 88 and the
                                ' message are set only when no earlier message exists. For
                                ' example, an XML error with read log L gives "Server produced
                                ' empty value for AudioFiles. Log:: L" with status 88, while a
                                ' read exception keeps its own message and an empty status.
                                strAudioFiles = "<EmptyResult>Server produced empty value for AudioFiles.</EmptyResult>"
                                If strErrorMessage.Length = 0 Then
                                    strErrorMessage = "Server produced empty value for AudioFiles."
                                    If strLog.Length > 0 Then
                                        strErrorMessage &= " Log:: " & strLog
                                    End If
                                    strErrorStatus = "88"
                                End If
                            End If

                            ' The markup is set as a string, so the response receives the document
                            ' markup produced by GetXmlDOM.InnerXml, or the placeholder.
                            .eAudioFiles.AnyXMLString = strAudioFiles
                            .eAudioFilesNamespace.vString = strAudioFilesNamespace
                            .eRunMode.vString = strRunMode
                            .eErrorStatus.vString = strErrorStatus
                            .eErrorMessage.vString = strErrorMessage
                            '-----------------------

                            '-----------------------
                            'Return GetRecords and Query from the Request XK or XML
                            If strErrorMessage.Length = 0 Then

                                ' The query echo is written only when there is no message, so a
                                ' status 88 reply or a read-exception reply carries no query
                                ' values.
                                With .eQuery.eResponse

                                    'eGetRecords Element: BeginDate
                                    If strBeginDate.Length > 0 Then
                                        .eBeginDate.vDate = strBeginDate
                                    End If

                                    'eGetRecords Element: EndDate
                                    If strEndDate.Length > 0 Then
                                        .eEndDate.vDate = strEndDate
                                    End If

                                    'eGetRecords Element: GetRecords
                                    .eGetRecords.vPositiveInteger = lngGetRecords

                                    'eGetRecords Element: Page
                                    If strPage.Length > 0 Then
                                        .ePage.vEnumeration = strPage
                                    End If

                                    'eGetRecords Element: ResultRecords 
                                    .eResultRecords.vInteger = lngResultRecords

                                    'eGetRecords Element: Start
                                    If lngStart > 0 Then
                                        .eStart.vPositiveInteger = lngStart
                                    End If

                                    'eGetRecords Element: TotalRecords
                                    .eTotalRecords.vInteger = lngTotalRecords

                                    'eGetRecords Element: Type
                                    .eType.vEnumeration = strType

                                    'eGetRecords Element: SeedCol
                                    'Not Back-end Mode
                                    If blnWriteSeedCollection = True Then
                                        If blnValidateOperator = True Then
                                            'If not data type element then
                                            If Not oSeedParameterCollection Is Nothing Then
                                                ' Each source seed gets one new response seed, and
                                                ' only its first filled criterion is copied, in the
                                                ' order BeginsWith, Contains, DateRange, Exact.
                                                For Each xSeed As solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse.xQuerySeed In oSeedParameterCollection.eSeedCol
                                                    With .eSeeds.eSeedCol.AddObject(New solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse.xQuerySeed, "")
                                                        If xSeed.eBeginsWith.xmlNode.ChildNodes.Count > 0 Then
                                                            .eBeginsWith.eName.vString = xSeed.eBeginsWith.eName.vString
                                                            .eBeginsWith.eValue.vString = xSeed.eBeginsWith.eValue.vString
                                                            .eBeginsWith.aConjunction = xSeed.eBeginsWith.aConjunction
                                                            'If Data Type Element Node
                                                        ElseIf xSeed.eContains.xmlNode.ChildNodes.Count > 0 Then
                                                            .eContains.eName.vString = xSeed.eContains.eName.vString
                                                            .eContains.eValue.vString = xSeed.eContains.eValue.vString
                                                            .eContains.aConjunction = xSeed.eContains.aConjunction
                                                            'If Data Type Element Node
                                                        ElseIf xSeed.eDateRange.xmlNode.ChildNodes.Count > 0 Then
                                                            .eDateRange.eName.vString = xSeed.eDateRange.eName.vString
                                                            .eDateRange.eBeginDate.vDate = xSeed.eDateRange.eBeginDate.vDate
                                                            .eDateRange.eEndDate.vDate = xSeed.eDateRange.eEndDate.vDate
                                                            .eDateRange.aConjunction = xSeed.eDateRange.aConjunction
                                                            'If Data Type Element Node
                                                        ElseIf xSeed.eExact.xmlNode.ChildNodes.Count > 0 Then
                                                            .eExact.eName.vString = xSeed.eExact.eName.vString
                                                            .eExact.eValue.vString = xSeed.eExact.eValue.vString
                                                            .eExact.aConjunction = xSeed.eExact.aConjunction
                                                        End If
                                                    End With
                                                Next
                                            End If
                                        End If
                                    End If


                                End With
                            End If
                            '-----------------------
                        End With
                        '-------------------------------------------
                    End If
                    '-------------------------------------------
                Else
                    ' Reached when the request passed its schema but carried a message or an empty
                    ' GetFiles element. The throw turns it into a status 99 reply.
                    WriteToLog(strModule, strFunctionName, "003 - Error: " & strErrorMessage, "Info")
                    Throw New Exception(strErrorMessage)
                End If

            Else
                ' The request failed its schema. Status 1 and the validator's message are set, and
                ' the outbox is not read.
                m_xResponse.eAudio.eGetFiles.eErrorStatus.vString = "1"
                m_xResponse.eAudio.eGetFiles.eErrorMessage.vString = strErrorMessage
            End If


            'Validate Response
            strErrorMessage = ""
            m_oCommon.F0020_ValidateResponseXML(m_blnEnableLog, m_oLog, m_xResponse, _
                                        m_strResponseSchemaPath, strModule, strFunctionName, strErrorMessage)

            'If the return XML is invalid then return XML will only show:
            If strErrorMessage.Length > 0 Then
                ' A response schema failure replaces any status, including 88, with status 1 and
                ' the validator's message.
                m_xResponse.eAudio.eGetFiles.eErrorStatus.vString = "1"
                m_xResponse.eAudio.eGetFiles.eErrorMessage.vString = strErrorMessage
                WriteToLog(strModule, strFunctionName, strErrorMessage, "Error")
            End If

            WriteToLog(strModule, strFunctionName, "Before returning Response object.", "Info")

            'Return XML value
            Return m_xResponse.GetXmlDOM

        Catch ex As Exception

            ' Unlike the other methods, this text also includes ex.ToString, so the exception type
            ' and stack trace go into both the log and the reply.
            strErrorMessage = ex.Message & "Stack:" & ex.ToString & ":::: Technical Error Message (Server): wAudio: " & "." & "  Time Stamp: " & Date.Now.ToString("yyyy-MM-dd hh:mm:ss")

            WriteToLog(strModule, strFunctionName, strErrorMessage, "error")

            With m_xResponse.eAudio.eGetFiles
                .eDocumentKey.vString = strDocumentKey
                .ePatientName.vString = strPatientName
                .eMedicalRecordsNumber.vString = strMedicalRecordsNumber
                ' AudioFiles is set to a fixed error node, so the element still has content even
                ' when the outbox read failed partway.
                .eAudioFiles.AnyXMLString = "<Error>Error for AudioFiles</Error>"
                .eAudioFilesNamespace.vString = strAudioFilesNamespace
                .eRunMode.vString = strRunMode
                .eErrorStatus.vString = "99"
                .eErrorMessage.vString = strErrorMessage
            End With

            ' The Finally block still runs after this return and saves the error response.
            Return m_xResponse.GetXmlDOM

        Finally

            'Save Response XML if specified in web.config.
            m_oCommon.F0030_SaveResponseXML(m_blnEnableLog, m_oLog, m_xResponse, strModule, strFunctionName, strErrorMessage)

        End Try

    End Function

    ''' <summary>
    ''' Same pattern as the other db helpers. It returns True unless an exception escapes, in which
    ''' case it returns False with ex.Message in strErrorMessage. GetFiles does not call it.
    ''' </summary>
    Private Function dbGetFiles(ByVal strDocumentKey As String, ByVal strPatientName As String, ByVal strMedicalRecordsNumber As String, ByVal strAudioFilesNamespace As String, ByVal strRunMode As String, ByRef intErrorStatus As Integer, ByRef strErrorMessage As String) As Boolean

        Dim strQuery As String = ""
        Try

            strQuery = " Write a SQL Query for perticular transaction."
            m_oCommon.QueryExecute(strQuery, m_arrDatabases, strErrorMessage, "")

            Return True

        Catch ex As Exception
            strErrorMessage = ex.Message
            Return False
        Finally

        End Try

    End Function

#End Region

End Class
