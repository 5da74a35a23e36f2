''' <summary>
''' Process-wide configuration and the helpers that build SQL text. Literals take the form of
''' the provider of DbConfig: Jet (#...# dates, True/False) unless it is SQL Server or MySQL
''' ('...' dates, 1/0). Without a DbConfig the Jet form is used.
''' </summary>
Public Module Common

    Private _dbConfig As DbConfiguration = Nothing
    Public Property DbConfig() As DbConfiguration
        Get
            Return _dbConfig
        End Get
        Set(ByVal value As DbConfiguration)
            _dbConfig = value
        End Set
    End Property

#Region "SQL text"
    ''' <summary>
    ''' True for the providers that take Jet SQL: Jet and every provider that is not SQL
    ''' Server or MySQL.
    ''' </summary>
    Friend Function IsJetProvider(ByVal providerId As DbConfiguration.EProvider) As Boolean
        Select Case providerId
            Case DbConfiguration.EProvider.SqlServer, DbConfiguration.EProvider.MySqlClient
                Return False
            Case Else
                Return True
        End Select
    End Function

    Private Function IsJet() As Boolean
        If DbConfig Is Nothing Then Return True
        Return IsJetProvider(DbConfig.BaseDbProviderId)
    End Function

    Private Function DateLiteral(ByVal value As Date, ByVal jetFormat As String, ByVal sqlFormat As String) As String
        If IsJet() Then
            Return "#" & value.ToString(jetFormat, System.Globalization.CultureInfo.InvariantCulture) & "#"
        End If
        Return "'" & value.ToString(sqlFormat, System.Globalization.CultureInfo.InvariantCulture) & "'"
    End Function

    ' table, column or constraint name: "OEEData" gives "[OEEData]"
    Public Function SQLDelimit(ByVal name As String) As String
        Return "[" & name & "]"
    End Function

    Public Function SQLTableField(ByVal tableName As String, ByVal fieldName As String) As String
        Return SQLDelimit(tableName) & "." & SQLDelimit(fieldName)
    End Function

    ' string literal with embedded quotes doubled: "O'Brien" gives "'O''Brien'"
    Public Function SQLQuote(ByVal text As String) As String
        Return "'" & Replace(text, "'", "''") & "'"
    End Function

    Public Function SQLDateTime(ByVal value As Date) As String
        Return DateLiteral(value, "yyyy-MM-dd HH:mm:ss", "yyyyMMdd HH:mm:ss")
    End Function

    Public Function SQLDateOnly(ByVal value As Date) As String
        Return DateLiteral(value, "yyyy-MM-dd", "yyyyMMdd")
    End Function

    Public Function SQLTimeOnly(ByVal value As Date) As String
        Return DateLiteral(value, "HH:mm:ss", "HH:mm:ss")
    End Function

    Public Function SQLBoolean(ByVal value As Boolean) As String
        If IsJet() Then
            Return If(value, "True", "False")
        End If
        Return If(value, "1", "0")
    End Function
#End Region

#Region "Messages"
    ''' <summary>
    ''' The type and message of the exception and of each inner exception, the SQL when given,
    ''' then the stack trace.
    ''' </summary>
    Public Function FormatMessage(ByVal ex As Exception, Optional ByVal sql As String = "") As String
        Dim sbResult As New System.Text.StringBuilder()
        Dim inner As Exception = ex
        Do While inner IsNot Nothing
            sbResult.AppendLine(inner.GetType.Name & ": " & inner.Message)
            inner = inner.InnerException
        Loop
        If Len(sql) > 0 Then sbResult.AppendLine("SQL: " & sql)
        sbResult.AppendLine("StackTrace:")
        sbResult.Append(ex.StackTrace)
        Return sbResult.ToString
    End Function
#End Region

#Region "Database files"
    ''' <summary>
    ''' Creates an empty Jet 4 database file at dataSource through ADOX, creating its folder
    ''' first. connectionString is the OLE DB connection string of the new file. Returns False,
    ''' creating nothing, when the file already exists or ADOX is not registered; ADOX errors
    ''' are thrown to the caller.
    ''' </summary>
    Public Function CreateDbJet4(ByVal dataSource As String, ByVal connectionString As String) As Boolean
        If System.IO.File.Exists(dataSource) Then Return False

        Dim strFolder As String = System.IO.Path.GetDirectoryName(dataSource)
        If Len(strFolder) > 0 AndAlso Not System.IO.Directory.Exists(strFolder) Then
            System.IO.Directory.CreateDirectory(strFolder)
        End If

        ' ADOX is late-bound through its ProgID, so no interop assembly is referenced.
        Dim oCatalogType As Type = Nothing
        Try
            oCatalogType = Type.GetTypeFromProgID("ADOX.Catalog")
        Catch ex As NotImplementedException
            ' no COM on this platform
        End Try
        If oCatalogType Is Nothing Then Return False

        Dim oCatalog As Object = Activator.CreateInstance(oCatalogType)
        oCatalogType.InvokeMember("Create", Reflection.BindingFlags.InvokeMethod, Nothing, oCatalog, New Object() {connectionString})
        Return System.IO.File.Exists(dataSource)
    End Function
#End Region

End Module
