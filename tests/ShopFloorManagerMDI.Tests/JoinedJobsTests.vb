Public Class JoinedJobsTests

    ''' <summary>
    ''' Edit ▸ Recorded Sessions lists the current session ends of the selected machine and data
    ''' item, newest first; the placeholders take the machine id, the data item number, the close
    ''' role and the current edit status, in that order.
    ''' </summary>
    <Fact>
    Public Sub SessionList_ReadsTheCurrentSessionEndsOfMachineAndDataItem()
        Assert.Equal("SELECT TOP 10 * FROM [MachEv2] WHERE [ConnectionId] = ? AND [DataItemNumber] = ? AND [ValueRoleId] = ? AND [EditStatusId] = ? ORDER BY [DateTimeStamp] DESC;",
                     SessionHistoryItems.SqlQueryText())
        Assert.Equal(New Object() {26, 3, CInt(Sfm800ToolsCommon.MEvConstants.EMEvValueRoleId.SessionClose), CInt(Sfm800ToolsCommon.MEvConstants.EMEvEditStatusId.Current)},
                     SessionHistoryItems.SqlParameters(26, 3))
    End Sub
End Class
