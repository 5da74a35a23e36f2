Public Class MembershipTests

    ' The containers of a data item are read from the linking table named after both tables, with
    ' the item's id as the parameter.
    <Fact>
    Public Sub ItemContainers_SelectTheLinkedSessionListIds()
        Dim containers As MemberItemContainers = Membership.Create(Membership.EMembershipType.MEvSessionListsToDataItems, 0)(MEvDataItem.Create(7))
        Using cmd As OleDb.OleDbCommand = containers.MakeSelectCommand()
            Assert.Equal("SELECT [SessionListId] FROM [ME2SessionListME2DataItem] WHERE [DataItemId] = ?", cmd.CommandText)
            Dim p As OleDb.OleDbParameter = Assert.Single(cmd.Parameters.Cast(Of OleDb.OleDbParameter)())
            Assert.Equal(7, CInt(p.Value))
        End Using
    End Sub

End Class
