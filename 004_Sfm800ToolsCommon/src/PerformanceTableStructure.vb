' Holds the PerformanceData table name and deletes one machine's rows from a chart data point's
' start onward, using a single OLE DB DELETE on the Performance database.
Imports System.Data.OleDb
Imports Sfm800DbStructure

Partial Public Class PerformanceTableStructure
    Inherits Table

    Private Const TableName = "PerformanceData"
    Public ReadOnly Overrides Property Name() As String
        Get
            Return TableName
        End Get
    End Property

    ''' <summary>
    ''' Returns True on success and never returns False. Any failure, including a connection error,
    ''' is rethrown wrapped in an InvalidOperationException.
    ''' </summary>
    Public Function CleanStaleData(ByVal mt As MachineTool, ByVal dp As ChtByDaysDataPoint) As Boolean
        Try
            Dim success As Boolean = False
            ' Delete data from PerformanceData table
            Using cn As New OleDbConnection(Common.DbConfig.ConnectionString(Sfm800DbStructure.DbConfiguration.EDbType.Performance))
                cn.Open()
                Dim cmd As OleDbCommand = cn.CreateCommand
                Dim query As String = GetQueryCleanStaleData(mt, dp)
                Debug.Print("CleanStaleData query: " & query)
                cmd.CommandText = query
                Dim recordsDeleted As Integer = cmd.ExecuteNonQuery
                Debug.Print("Deleted records from PerformanceData: " & recordsDeleted)
                success = True
            End Using
            Return success
        Catch ex As Exception
            Throw New InvalidOperationException("Failed to get data points", ex)
        End Try
    End Function

    Private Function GetQueryCleanStaleData(ByVal mt As MachineTool, ByVal dp As ChtByDaysDataPoint) As String
        ' Deletes rows where Start is at or after dp.DisplayedStartTime and MachineId equals
        ' mt.Id. For machine 7, rows that started earlier are kept, and other machines' rows are
        ' untouched.
        Return "DELETE FROM " & Common.SQLDelimit(TableName) &
            " WHERE " & Common.SQLDelimit(ColumnId.EColumnId.Start.ToString) & " >= " & Common.SQLDateTime(dp.DisplayedStartTime) &
            " AND " & Common.SQLDelimit(ColumnId.EColumnId.MachineId.ToString) & " = " & mt.Id
    End Function
End Class
