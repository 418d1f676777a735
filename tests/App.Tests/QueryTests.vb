Imports System.Data.Common
Imports solraTra.Medical_Surgery_OperativeNote_Test01_Audio_RR_01_ResponseResponse

''' <summary>
''' CCommon's query helpers on an SQLite file, through Mono's ADO.NET provider Mono.Data.Sqlite.
''' </summary>
Public Class QueryTests

    ''' <summary>
    ''' The database file sits in the working directory. The constructor deletes and rebuilds it, so
    ''' each test class instance starts from the same five rows.
    ''' </summary>
    Private Const CONNECTION As String = "Data Source=query.db"
    ''' <summary>
    ''' This holds one row per database for CCommon. Column 0 is the name the calls pass as "Main",
    ''' column 1 the connection string and column 3 the provider name; column 2 stays Nothing.
    ''' </summary>
    Private ReadOnly m_arrDatabases(0, 3) As String
    Private ReadOnly m_oCommon As New CCommon

    Public Sub New()
        m_arrDatabases(0, 0) = "Main"
        m_arrDatabases(0, 1) = CONNECTION
        m_arrDatabases(0, 3) = "Mono.Data.Sqlite"
        File.Delete("query.db")
        ' Name defaults to 'New' and City has no default. The QueryExecute test relies on this,
        ' because a DEFAULT VALUES row gets Name 'New' and a NULL City.
        Execute("CREATE TABLE Patient (Name TEXT DEFAULT 'New', City TEXT, Notes TEXT, Age INT, Active BOOLEAN)")
        ' Each string is Name, City and Notes. In the seed test only the first two rows pass: the
        ' xray row fails the Notes seed, Boston fails the City seed and Bob fails the Name seed.
        For Each strRow As String In {"Ann Springfield fine", "Ann Spokane ok", "Ann Springfield xray", "Ann Boston fine", "Bob Springfield fine"}
            ' The three split words are followed by Age 40 and Active True, giving five values
            ' bound to @p0 to @p4 in order.
            Execute("INSERT INTO Patient (Name, City, Notes, Age, Active) VALUES (@p0, @p1, @p2, @p3, @p4)", strRow.Split(" "c).Concat({40, True}).ToArray())
        Next
    End Sub

    Private Shared Sub Execute(ByVal strSQL As String, ByVal ParamArray arrValues() As Object)
        Using oConnection As DbConnection = DbProviderFactories.GetFactory("Mono.Data.Sqlite").CreateConnection()
            oConnection.ConnectionString = CONNECTION
            oConnection.Open()
            Using oCommand As DbCommand = oConnection.CreateCommand()
                oCommand.CommandText = strSQL
                For intValue As Integer = 0 To arrValues.Length - 1
                    Dim oParameter As DbParameter = oCommand.CreateParameter()
                    oParameter.ParameterName = "@p" & intValue
                    oParameter.Value = arrValues(intValue)
                    oCommand.Parameters.Add(oParameter)
                Next
                oCommand.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Each call builds a new response object, so seeds added in one test never reach another.
    ''' </summary>
    Private Shared Function Seeds() As solraTra.xCollection(Of xQuerySeed)
        Return New xResponseResponse().eAudio.eGetFiles.eQuery.eResponse.eSeeds.eSeedCol
    End Function

    <Fact>
    Public Sub Seeds_give_the_WHERE_clause_that_selects_the_matching_rows()
        Dim oSeeds As solraTra.xCollection(Of xQuerySeed) = Seeds()
        With oSeeds.AddObject(New xQuerySeed, "").eExact
            .eName.vString = "Name"
            .eValue.vString = "Ann"
            .aConjunction = "AND"
        End With
        With oSeeds.AddObject(New xQuerySeed, "").eBeginsWith
            .eName.vString = "City"
            .eValue.vString = "Sp"
            .aConjunction = "AND"
        End With
        With oSeeds.AddObject(New xQuerySeed, "").eContains
            .eName.vString = "Notes"
            .eValue.vString = "x"
            ' The last seed has no conjunction and aType "not", which turns the contains test into
            ' NOT LIKE.
            .aType = "not"
        End With
        Dim strErrorMessage As String = ""

        Dim strSQL As String = m_oCommon.GetSQLQuery(m_arrDatabases, oSeeds, "SELECT City FROM Patient WHERE ", strErrorMessage, "Patient", "Main")

        Assert.Equal("", strErrorMessage)
        ' Exact gives =, BeginsWith a trailing % and Contains % on both sides. The two spaces
        ' before the closing parenthesis are part of the expected text, so changing how terms are
        ' joined breaks this assertion.
        Assert.Equal("SELECT City FROM Patient WHERE (Name = 'Ann' AND City LIKE 'Sp%' AND Notes NOT LIKE '%x%'  )", strSQL)
        ' ORDER BY fixes the order that the assertion compares, with Spokane before Springfield.
        Dim oRows As DataRowCollection = m_oCommon.GetDataSet(m_arrDatabases, strSQL & " ORDER BY City", strErrorMessage, "").Tables(0).Rows
        Assert.Equal({"Spokane", "Springfield"}, oRows.Cast(Of DataRow).Select(Function(oRow) oRow("City").ToString))
    End Sub

    <Fact>
    Public Sub A_seed_that_is_not_a_column_is_refused()
        Dim oSeeds As solraTra.xCollection(Of xQuerySeed) = Seeds()
        ' Colour is not a column of Patient, and the refusal comes back in strErrorMessage rather
        ' than as an exception.
        oSeeds.AddObject(New xQuerySeed, "").eExact.eName.vString = "Colour"
        Dim strErrorMessage As String = ""

        m_oCommon.GetSQLQuery(m_arrDatabases, oSeeds, "SELECT * FROM Patient WHERE ", strErrorMessage, "Patient", "Main")

        Assert.Equal("SeedName Colour is not a valid seed for this query.", strErrorMessage)
    End Sub

    ''' <summary>
    ''' Active is BOOLEAN and Age is INT, so "yes" and "old" fail the type check. The message joins
    ''' the column name with a reason for each type.
    ''' </summary>
    <Theory>
    <InlineData("Active", "yes", "A Boolean value is required.")>
    <InlineData("Age", "old", "A numeric value is required.")>
    Public Sub A_value_of_the_wrong_data_type_is_refused(ByVal strColumn As String, ByVal strValue As String, ByVal strReason As String)
        Dim oSeeds As solraTra.xCollection(Of xQuerySeed) = Seeds()
        With oSeeds.AddObject(New xQuerySeed, "").eExact
            .eName.vString = strColumn
            .eValue.vString = strValue
        End With
        Dim strErrorMessage As String = ""

        m_oCommon.GetSQLQuery(m_arrDatabases, oSeeds, "SELECT * FROM Patient WHERE ", strErrorMessage, "Patient", "Main")

        Assert.Equal("Value given for the seed " & strColumn & " is not the correct data type. " & strReason, strErrorMessage)
    End Sub

    <Fact>
    Public Sub QueryExecute_writes_a_row_that_GetDataSet_reads()
        Dim strErrorMessage As String = ""

        Assert.True(m_oCommon.QueryExecute("INSERT INTO Patient DEFAULT VALUES", m_arrDatabases, strErrorMessage, "Main"))

        ' City IS NULL matches only the new row, since every seeded row has a city. The second
        ' Read returning False proves it is the only one, and GetFieldValue gives "" for its NULL
        ' City.
        Dim oReader As DataTableReader = m_oCommon.GetDataSet(m_arrDatabases, "SELECT Name, City FROM Patient WHERE City IS NULL", strErrorMessage, "Main").CreateDataReader()
        Assert.True(oReader.Read())
        Assert.Equal("New", m_oCommon.GetFieldValue(oReader, "Name"))
        Assert.Equal("", m_oCommon.GetFieldValue(oReader, "City"))
        Assert.False(oReader.Read())
    End Sub

    <Fact>
    Public Sub Strings_are_checked_against_their_expression_and_times_formatted()
        ' An empty value passes when the field is Optional. A Required value that misses the
        ' pattern throws a plain Exception that names the field and echoes the value.
        Assert.True(m_oCommon.ValidateStringByExpression("MedicalRecordsNumber", "", "[0-9]+", "Optional"))
        Assert.True(m_oCommon.ValidateStringByExpression("MedicalRecordsNumber", "042", "[0-9]+", "Required"))
        Dim ex As Exception = Assert.Throws(Of Exception)(Function() m_oCommon.ValidateStringByExpression("MedicalRecordsNumber", "42a", "[0-9]+", "Required"))
        Assert.StartsWith("MedicalRecordsNumber value is incorrect. The incorrect submitted value is '42a'.", ex.Message)
        ' GetTime turns 24-hour 14:05 into 12-hour 02:05 PM.
        Assert.Equal("02:05 PM", m_oCommon.GetTime("14:05"))
    End Sub

End Class
