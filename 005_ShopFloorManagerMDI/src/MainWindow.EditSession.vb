Imports Sfm800ToolsCommon

Partial Public Class MainWindow
    ''' <summary>
    ''' Recorded sessions can be edited only for a Production session item of a machine.
    ''' </summary>
    Private Sub menuEdit_SubmenuOpened(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles menuEdit.SubmenuOpened
        menuEditSession.IsEnabled = IsValidForEdit
    End Sub

    ''' <summary>
    ''' Edit > Recorded Sessions: the recorded sessions of the selected machine and data item are
    ''' listed, and the one chosen opens in EditSelectedSessionWindow, which saves its changes itself.
    ''' </summary>
    Private Sub menuEditSession_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        My.Application.DbRulesWrapper.LogMessage("menuEditSession_Click: begin", Sfm800DbRules.DbRulesWrapper.EMessageLevel.DEBUG)
        Try
            Dim sessions As SessionHistoryItems = SessionHistoryItems.Create(MyUserFeedback, EventData.MachineTool, EventData.DataItem)
            If sessions.Count = 0 Then
                MessageBox.Show(Me, "No recorded session of the selected machine and data item is followed by another session.", "Edit Session")
                Return
            End If
            Dim item As MEvSessionHistoryItem = sessions.Choose(Me)
            If item IsNot Nothing Then
                Dim dlg As New EditSelectedSessionWindow()
                dlg.Owner = Me
                If dlg.Edit(MyUserFeedback, item).Value = EditSelectedSessionWindow.EditResult.ResultId.ChangedStartOrEndTimes Then
                    ' The warning rests on the last recorded event, which the edit may have moved.
                    UpdateWarningMessage()
                End If
            End If
        Catch ex As Exception
            My.Application.DbRulesWrapper.LogMessage(ex.ToString, Sfm800DbRules.DbRulesWrapper.EMessageLevel.ERROR)
            MessageBox.Show(Me, ex.Message, "Edit Session")
        Finally
            My.Application.DbRulesWrapper.LogMessage("menuEditSession_Click: end")
        End Try
    End Sub
End Class
