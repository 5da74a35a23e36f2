Imports Sfm800ToolsCommon

''' <summary>
''' The recorded sessions of one machine and data item that EditSelectedSessionWindow can edit,
''' newest first. Each is a closed session followed by a later one, whose start bounds the edited
''' end.
''' </summary>
Public Class SessionHistoryItems
    Inherits List(Of MEvSessionHistoryItem)

    ' the newest sessions looked at, as many as the history list view holds
    Public Const MaximumCount As Integer = 10

    Private Sub New()
    End Sub

    ''' <summary>
    ''' An empty list, with no Factory, when the data item is not among the machine event data
    ''' items.
    ''' </summary>
    Public Shared Function Create(ByVal uf As UserFeedback, ByVal mt As MachineTool, ByVal di As MachineEvent.DataItem) As SessionHistoryItems
        Dim result As New SessionHistoryItems
        result.Factory = MEvSessionHistoryListViewData.ColumnDefinitionsFactory.Create(di)
        If result.Factory Is Nothing Then
            Return result
        End If

        Dim records As New List(Of MEvDataRecord)
        Using cn As New OleDbConnection(GlobalData.MyRoot.Configuration.DbConfig.ConnectionString(DbConfiguration.EDbType.SourceAndData))
            Dim cmd As OleDbCommand = cn.CreateCommand
            cmd.CommandText = SqlQueryText()
            ' OleDb binds ? placeholders by position, in the order of SqlParameters.
            For Each value As Object In SqlParameters(mt.Id, di.BaseDataItemNumber)
                cmd.Parameters.AddWithValue("?", value)
            Next
            cn.Open()
            Using dr As OleDbDataReader = cmd.ExecuteReader
                Do While dr.Read
                    Dim sessionRecord As MEvDataRecord = MEvDataRecord.ReadFromDataRecord(dr, result.Factory.DataItem, records.Count + 1)
                    If sessionRecord IsNot Nothing Then
                        records.Add(sessionRecord)
                    End If
                Loop
            End Using
        End Using

        ' The start and the next session are read once the reader is closed.
        For Each sessionRecord As MEvDataRecord In records
            Dim item As MEvSessionHistoryItem = MEvSessionHistoryItem.Create(result.Factory, sessionRecord, Utility.MyData.MachineEventHandler.DataRecords.GetStart(sessionRecord), result.Factory.DataItem, mt)
            If item.GetNextSession(uf) IsNot Nothing Then
                result.Add(item)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' The current version of each session end record, newest first.
    ''' </summary>
    Public Shared Function SqlQueryText() As String
        Return String.Format("SELECT TOP {0} * FROM [{1}] WHERE [{2}] = ? AND [{3}] = ? AND [{4}] = ? AND [{5}] = ? ORDER BY [{6}] DESC;",
                             MaximumCount, Utility.MyData.MachineEventHandler.DataRecords.TableName,
                             MEvDataRecord.EFieldId.ConnectionId, MEvDataRecord.EFieldId.DataItemNumber,
                             MEvDataRecord.EFieldId.ValueRoleId, MEvDataRecord.EFieldId.EditStatusId,
                             MEvDataRecord.EFieldId.DateTimeStamp)
    End Function

    Public Shared Function SqlParameters(ByVal connectionId As Integer, ByVal dataItemNumber As Integer) As Object()
        Return {connectionId, dataItemNumber, CInt(MEvConstants.EMEvValueRoleId.SessionClose), CInt(MEvConstants.EMEvEditStatusId.Current)}
    End Function

    ''' <summary>
    ''' Column layouts of the sessions' data item.
    ''' </summary>
    Private _factory As MEvSessionHistoryListViewData.ColumnDefinitionsFactory = Nothing
    Public Property Factory As MEvSessionHistoryListViewData.ColumnDefinitionsFactory
        Get
            Return _factory
        End Get
        Private Set(ByVal value As MEvSessionHistoryListViewData.ColumnDefinitionsFactory)
            _factory = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing when the list window is cancelled. The list must hold a session, so it has a Factory.
    ''' </summary>
    Public Function Choose(ByVal mw As MainWindow) As MEvSessionHistoryItem
        Dim ssw As New SessionSelectWindow(mw, Me)
        ssw.ShowDialog()
        ' The window only hides itself on OK or Cancel, so the selection is read before Close.
        Dim result As MEvSessionHistoryItem = ssw.SelectedSession
        ssw.Close()
        Return result
    End Function
End Class
