''' <summary>
''' Checks that a pending end-time edit on a session history item moves its run end and cycle time,
''' raises change notices for exactly the affected properties in a fixed order, and is undone by
''' clearing the pending changes.
''' </summary>
Public Class SessionHistoryItemTests

    ' A pending end-time edit shows in the run end and cycle time until it is cleared, and tells
    ' the list views which columns changed.
    <Fact>
    Public Sub PendingEndTime_ChangesTheCycleUntilCleared()
        ' The record runs from 8:00 to 9:30, so its unedited cycle time is 90 minutes.
        Dim record As MEvDataRecord = SessionTestData.ReadRecord(5, MEvConstants.EMEvValueRoleId.SessionClose, #1/8/2024 9:30:00 AM#, #1/8/2024 8:00:00 AM#)
        Dim item As MEvSessionHistoryItem = MEvSessionHistoryItem.Create(Nothing, record, Nothing, Nothing, Nothing)
        Assert.Equal(TimeSpan.FromMinutes(90), item.CycleTime)
        Dim changed As New List(Of String)
        AddHandler item.PropertyChanged, Sub(sender, e) changed.Add(e.PropertyName)

        ' Moving the end to 10:00 leaves the 8:00 start alone, so the cycle becomes 120 minutes.
        item.UpdatePendingChange(PendingChange.CreateEditedTime(PendingChange.EChangeId.EndTime, #1/8/2024 10:00:00 AM#, 0))

        Assert.Equal(#1/8/2024 8:00:00 AM#, item.RunStartTimestamp)
        Assert.Equal(#1/8/2024 10:00:00 AM#, item.RunEndTimestamp)
        Assert.Equal(TimeSpan.FromMinutes(120), item.CycleTime)
        Assert.Equal("X", item.HasPendingChanges)
        ' The whole list is compared in order, so an extra, missing or reordered notice fails the
        ' test.
        Assert.Equal({"RunEndTimestamp", "CycleTime", "HasPendingChanges"}, changed)

        item.ClearPendingChanges()
        Assert.Equal(TimeSpan.FromMinutes(90), item.CycleTime)
        Assert.Equal("", item.HasPendingChanges)
    End Sub

End Class
