Imports System.Data.OleDb

''' <summary>
''' Base for table descriptions. A subclass supplies Name and the provider, and fills Columns,
''' Indexes and Keys before CreateTable runs.
''' </summary>
Public MustInherit Class Table

#Region "Private members"
    Private _providerId As DbConfiguration.EProvider = DbConfiguration.EProvider.Jet40
    Private _columns As Columns = Nothing
    Private _indexes As Indexes = Nothing
    Private _keys As Keys = Nothing
#End Region

    ' don't let anyone create an instance of the base class
    Private Sub New()
    End Sub

    ' define the constructor for all inherited classes
    Protected Sub New(ByVal providerId As DbConfiguration.EProvider)
        ' ProviderId has a private setter, so it stays fixed for the object's life.
        Me.ProviderId = providerId
    End Sub

#Region "Public properties"
    Public MustOverride ReadOnly Property Name() As String

    Public Property ProviderId() As DbConfiguration.EProvider
        Get
            Return _providerId
        End Get
        Private Set(ByVal value As DbConfiguration.EProvider)
            _providerId = value
        End Set
    End Property
#End Region

#Region "Create Table"
    ''' <summary>
    ''' Create this table on the referenced database.
    ''' </summary>
    ''' <param name="cnn">Connection to the database in which the table will be created.</param>
    ''' <returns>True = success, False = failure.</returns>
    ''' <remarks>Also creates the table's columns, indexes and keys.</remarks>
    Public Function CreateTable(ByVal cnn As OleDb.OleDbConnection) As Boolean

        ' create the table and its columns
        If Not CreateTableAndBuildColumns(cnn) Then Return False

        ' create indexes
        If Not BuildIndexes(cnn) Then Return False

        ' create primary, unique and foreign keys
        If Not BuildKeys(cnn) Then Return False

        ' indicate success
        Return True
    End Function

    ' setup the CREATE TABLE command and execute it
    Private Function CreateTableAndBuildColumns(ByVal cnn As OleDb.OleDbConnection) As Boolean
        Dim strSql As String = ""

        Try
            ' create database command
            Dim cmd As OleDbCommand = cnn.CreateCommand

            ' setup the CREATE TABLE command
            strSql = "CREATE TABLE " & Common.SQLDelimit(Me.Name) & ChrW(13) & ChrW(10) & vbTab & "("
            ' The flag puts ", " plus CR LF and a tab before every column but the first.
            ' Columns appear in list order. With no columns, the statement is sent with empty
            ' parentheses.
            Dim notFirstTime As Boolean = False
            For Each column As Column In Me.Columns
                If notFirstTime Then
                    strSql &= ", " & ChrW(13) & ChrW(10) & vbTab
                Else
                    notFirstTime = True
                End If
                strSql &= column.ColumnSQLDescription
            Next column
            strSql &= ")"
            Debug.Print(strSql)

            ' Set the SQL statement
            cmd.CommandText = strSql

            ' Execute database command
            cmd.ExecuteNonQuery()


        Catch ex As Exception
            ' Any failure, a SQL error included, is rethrown with the full statement text.
            ' CreateTable therefore never gets False from this step.
            Throw New ApplicationException("failure on executing SQL Query: " & ChrW(13) & ChrW(10) & strSql, ex)
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Index and key errors propagate unwrapped from ExecuteNonQuery. No transaction covers
    ''' CreateTable, so after a failure the table and any earlier indexes or keys remain, and a
    ''' rerun has to drop them first.
    ''' </summary>
    Private Function BuildIndexes(ByVal cnn As OleDb.OleDbConnection) As Boolean
        ' create indexes - not part of primary CREATE TABLE statement
        For Each index As Index In Me.Indexes
            ' create database command
            Dim cmd As OleDbCommand = cnn.CreateCommand

            ' setup the CREATE INDEX command and load it into our command object
            Dim strSql As String = index.CreateCommandText
            ' The statement is printed before it runs, so a failing one is the last in the
            ' debug output.
            Debug.Print(strSql)
            cmd.CommandText = strSql

            ' Execute database command
            cmd.ExecuteNonQuery()
        Next index

        Return True
    End Function

    Private Function BuildKeys(ByVal cnn As OleDb.OleDbConnection) As Boolean
        ' Runs after BuildIndexes, in list order. Foreign keys need their referenced tables,
        ' and inverted keys alter the related table, so those tables must be created first.
        For Each key As Key In Me.Keys
            ' create database command
            Dim cmd As OleDbCommand = cnn.CreateCommand

            ' setup the ALTER TABLE command and load it into our command object
            Dim strSql As String = key.CreateCommandText
            Debug.Print(strSql)
            cmd.CommandText = strSql

            ' Execute database command
            cmd.ExecuteNonQuery()
        Next key

        Return True
    End Function
#End Region

#Region "Column element"
    Public ReadOnly Property Columns() As Columns
        Get
            ' Created on first read and bound to this table. Later reads return the same
            ' instance.
            If _columns Is Nothing Then
                _columns = Sfm800DbStructure.Columns.Create(Me)
            End If
            Return _columns
        End Get
    End Property
#End Region

#Region "Index element"
    Public ReadOnly Property Indexes() As Indexes
        Get
            If _indexes Is Nothing Then
                _indexes = Sfm800DbStructure.Indexes.Create(Me)
            End If
            Return _indexes
        End Get
    End Property
#End Region

#Region "Key element"
    Public ReadOnly Property Keys() As Keys
        Get
            If _keys Is Nothing Then
                _keys = Sfm800DbStructure.Keys.Create(Me)
            End If
            Return _keys
        End Get
    End Property
#End Region

End Class
