' Common.DbConfig is process-wide, so every test that sets it is in this class.
Public Class CommonTests

    ''' <summary>
    ''' The provider id is the only part that varies; the configuration always reports valid, and
    ''' gives connection strings such as "db0" from the type number.
    ''' </summary>
    Private Class TestConfiguration
        Inherits DbConfiguration
        Private ReadOnly _providerId As EProvider
        Public Sub New(providerId As EProvider)
            _providerId = providerId
        End Sub
        Public Overrides ReadOnly Property IsValid As Boolean
            Get
                Return True
            End Get
        End Property
        Public Overrides ReadOnly Property ConnectionString(typeId As EDbType) As String
            Get
                Return "db" & CInt(typeId)
            End Get
        End Property
        Public Overrides ReadOnly Property BaseDbProviderId As EProvider
            Get
                Return _providerId
            End Get
        End Property
        Public Overrides ReadOnly Property DatabaseSupportFolder As String
            Get
                Return ""
            End Get
        End Property
    End Class

    <Theory>
    <InlineData(-1, "#2024-03-05 07:08:09#|#2024-03-05#|#07:08:09#|True|False")>
    <InlineData(DbConfiguration.EProvider.DbProviderToolsCommon, "#2024-03-05 07:08:09#|#2024-03-05#|#07:08:09#|True|False")>
    <InlineData(DbConfiguration.EProvider.SqlServerClient, "'20240305 07:08:09'|'20240305'|'07:08:09'|1|0")>
    Public Sub Literals_TakeTheFormOfTheConfiguredProvider(providerId As Integer, expected As String)
        ' -1 stands for no configuration at all: DbConfig stays Nothing, and the literals then
        ' match DbProviderToolsCommon (#-delimited, True/False). SqlServerClient gives quoted
        ' compact dates and 1/0.
        Common.DbConfig = If(providerId < 0, Nothing, New TestConfiguration(CType(providerId, DbConfiguration.EProvider)))
        Try
            Dim d As New Date(2024, 3, 5, 7, 8, 9)
            Assert.Equal(expected, String.Join("|", SQLDateTime(d), SQLDateOnly(d), SQLTimeOnly(d), SQLBoolean(True), SQLBoolean(False)))
        Finally
            ' DbConfig is shared by the whole process, so the Finally resets it even when the
            ' assertion fails.
            Common.DbConfig = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub QuoteAndDelimit_EscapeAndBracket()
        ' The inner single quote is doubled, then the whole text is wrapped in quotes.
        Assert.Equal("'O''Brien'", SQLQuote("O'Brien"))
        ' The table and field are bracketed separately, then joined with a dot.
        Assert.Equal("[MachEv2].[Id]", SQLTableField("MachEv2", "Id"))
    End Sub

    <Fact>
    Public Sub FormatMessage_GivesInnerMessageAndSql()
        ' Both exceptions must appear as "Type: message", with the SQL after "SQL: ".
        Dim text = FormatMessage(New ApplicationException("outer", New InvalidOperationException("inner")), "SELECT 1")
        Assert.Contains("ApplicationException: outer", text)
        Assert.Contains("InvalidOperationException: inner", text)
        Assert.Contains("SQL: SELECT 1", text)
    End Sub

End Class
