''' <summary>
''' Builds a four-column table T with one index and a primary key, then checks the SQL text the
''' structure classes produce for it. Column definitions are compared in the Jet and SQL Server
''' dialects. The index, primary key and foreign-key statements use Jet40 and are compared whole,
''' including newlines and tabs.
''' </summary>
Public Class StructureSqlTests

    Private Class TestColumnId
        Inherits Column.IdBase
        Private ReadOnly _name As String
        Public Sub New(name As String)
            _name = name
        End Sub
        Public Overrides ReadOnly Property BaseId As Integer
            Get
                ' Every column reports 0; only the name tells them apart.
                Return 0
            End Get
        End Property
        Public Overrides ReadOnly Property BaseName As String
            Get
                Return _name
            End Get
        End Property
    End Class

    Private Class TestTable
        Inherits Table
        Public Sub New(providerId As DbConfiguration.EProvider)
            MyBase.New(providerId)
            ' Id is the only column created with the fourth argument True, and it alone comes out
            ' as COUNTER or IDENTITY(1,1).
            Columns.CreateAndAdd(New TestColumnId("Id"), Column.EDbType.DbInteger, 0, True, False)
            ' 127 is the size, giving TEXT(127) or nvarchar(127). The fifth argument True makes
            ' Name the only NULL column.
            Columns.CreateAndAdd(New TestColumnId("Name"), Column.EDbType._String, 127, False, True)
            Columns.CreateAndAdd(New TestColumnId("Start"), Column.EDbType._Date, 0, False, False)
            Columns.CreateAndAdd(New TestColumnId("Ratio"), Column.EDbType._Double, 0, False, False)
            Indexes.CreateAndAdd("NameStartIndex", {"Name", "Start"})
            Keys.CreateAndAddPrimaryKey("PK_T", {"Id"})
        End Sub
        Public Overrides ReadOnly Property Name As String
            Get
                Return "T"
            End Get
        End Property
    End Class

    ' The CREATE TABLE statement is joined from these column definitions, in list order.
    <Theory>
    <InlineData(DbConfiguration.EProvider.Jet4OleDb, "[Id] COUNTER NOT NULL|[Name] TEXT(127) NULL|[Start] DATETIME NOT NULL|[Ratio] DOUBLE NOT NULL")>
    <InlineData(DbConfiguration.EProvider.SqlServer, "[Id] int IDENTITY(1,1) NOT NULL|[Name] nvarchar(127) NULL|[Start] datetime NOT NULL|[Ratio] float NOT NULL")>
    Public Sub Columns_DescribeEachColumnInTheTablesDialect(providerId As DbConfiguration.EProvider, expected As String)
        Dim t As New TestTable(providerId)
        ' Joining with "|" compares all four definitions in list order in one assertion.
        Assert.Equal(expected, String.Join("|", t.Columns.Select(Function(c) c.ColumnSQLDescription)))
    End Sub

    <Fact>
    Public Sub IndexAndKey_BuildTheirStatements()
        Dim t As New TestTable(DbConfiguration.EProvider.Jet40)
        Dim nl = Environment.NewLine
        ' The index and table names are bracketed, but the column list is not.
        Assert.Equal("CREATE INDEX [NameStartIndex] ON [T] (Name, Start)", t.Indexes.Single.CreateCommandText)
        Assert.Equal("ALTER TABLE [T]" & nl & vbTab & " ADD CONSTRAINT [PK_T] PRIMARY KEY" & nl & vbTab & "(Id)" & nl,
                     t.Keys.Single.CreateCommandText)
    End Sub

    <Fact>
    Public Sub ForeignKey_NamedAfterBothTablesWithCascade()
        Dim t As New TestTable(DbConfiguration.EProvider.Jet40)
        ' The constraint name TP joins the two table names T and P; deleteCascade adds the final
        ' ON DELETE CASCADE line.
        Dim k = Key.CreateForeignKey(t, {"ParentId"}, "P", {"Id"}, deleteCascade:=True)
        Dim nl = Environment.NewLine
        Assert.Equal("ALTER TABLE [T]" & nl & vbTab & " ADD CONSTRAINT [TP] FOREIGN KEY" & nl & vbTab & "(ParentId)" & nl &
                     vbTab & "REFERENCES [P]" & nl & vbTab & "(Id)" & nl & "ON DELETE CASCADE" & nl, k.CreateCommandText)
    End Sub

End Class
