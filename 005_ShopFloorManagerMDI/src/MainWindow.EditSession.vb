Imports System.Windows
Imports Sfm800ToolsCommon

Partial Public Class MainWindow
    ''' <summary>
    ''' Edit > Last Session: the last session recorded for the selected machine and data item opens
    ''' in EditSelectedSessionWindow, which saves its changes itself.
    ''' </summary>
    Private Sub menuEditLastSession_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        My.Application.DbRulesWrapper.LogMessage("menuEditLastSession_Click: begin", Sfm800DbRules.DbRulesWrapper.EMessageLevel.DEBUG)
        Try
            Dim item As MEvSessionHistoryItem = GetLastSessionHistoryItem(EventData.MachineTool, EventData.DataItem)
            If item Is Nothing Then
                MessageBox.Show(Me, "No completed session is recorded for the selected machine and data item.", "Edit Last Session")
                Return
            End If
            Dim dlg As New EditSelectedSessionWindow()
            dlg.Owner = Me
            dlg.Edit(MyUserFeedback, item)
        Catch ex As Exception
            My.Application.DbRulesWrapper.LogMessage(ex.ToString, Sfm800DbRules.DbRulesWrapper.EMessageLevel.ERROR)
            MessageBox.Show(Me, ex.Message, "Edit Last Session")
        Finally
            My.Application.DbRulesWrapper.LogMessage("menuEditLastSession_Click: end")
        End Try
    End Sub

    ''' <summary>
    ''' The last record of the machine and data item, when it closes a session, as the session
    ''' item EditSelectedSessionWindow edits (with its start record); otherwise Nothing.
    ''' </summary>
    Private Function GetLastSessionHistoryItem(ByVal mt As MachineTool, ByVal di As MachineEvent.DataItem) As MEvSessionHistoryItem
        If (mt Is Nothing) OrElse (di Is Nothing) Then
            Return Nothing
        End If
        Dim cfg As Sfm800DbStructure.DbConfiguration = GlobalData.MyRoot.Configuration.DbConfig
        Dim mdr As MEvDataRecord = New SfData().LastRecordedMEvDataRecord(cfg.ConnectionString(Sfm800DbStructure.DbConfiguration.EDbType.DataCollection),
                                                                           cfg.ConnectionString(Sfm800DbStructure.DbConfiguration.EDbType.SourceAndData),
                                                                           mt.Id, di.BaseRecordId)
        If (mdr Is Nothing) OrElse (mdr.Value.RoleId <> MEvConstants.EMEvValueRoleId.SessionClose) Then
            Return Nothing
        End If
        Dim factory As MEvSessionHistoryListViewData.ColumnDefinitionsFactory = MEvSessionHistoryListViewData.ColumnDefinitionsFactory.Create(di)
        If factory Is Nothing Then
            Return Nothing
        End If
        Dim records As MEvDataRecords = Utility.MyData.MachineEventHandler.DataRecords
        Return MEvSessionHistoryItem.Create(factory, mdr, records.GetStart(mdr), factory.DataItem, mt)
    End Function
End Class
