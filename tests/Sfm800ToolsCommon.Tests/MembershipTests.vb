Public Class MembershipTests

    ' The containers of a data item are read from the linking table named after both tables; the
    ' item's id goes in as the parameter (OleDbParameter itself cannot be made on Mono).
    <Fact>
    Public Sub ItemContainers_SelectTheLinkedSessionListIds()
        Dim containers As MemberItemContainers = Membership.Create(Membership.EMembershipType.MEvSessionListsToDataItems, 0)(MEvDataItem.Create(7))
        Assert.Equal("SELECT [SessionListId] FROM [ME2SessionListME2DataItem] WHERE [DataItemId] = ?", containers.SelectCommandText)
    End Sub

End Class
