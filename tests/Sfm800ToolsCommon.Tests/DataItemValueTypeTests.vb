' A data item read from ME2DataItem: which value type and value list it keeps, and how its
' utilization role reads. The numbers are those the table stores (part 005 writes the same ones).
Public Class DataItemValueTypeTests

    ''' <summary>
    ''' Builds a data item whose properties are all fixed except the stored value type, value list
    ''' and utilization role. Those arrive as raw integers and are cast, so numbers outside the
    ''' enum, such as 42, can be tried.
    ''' </summary>
    Private Shared Function Item(valueTypeId As Integer, list As MEvValueList, roleId As Integer) As MEvDataItem
        Return MEvDataItem.Create(7, 12, "Run", "Run", False, "", MEvConstants.EMEvIdentifierObjectTypeId.None,
                                  MEvConstants.EMEvIdentifierObjectModeId.Id, MEvConstants.EMEvDataItemTypeId.Singleton,
                                  True, True, CType(valueTypeId, MEvConstants.EMEvValueTypeId), list, False,
                                  MEvConstants.EMEvItemDataTypeId.Text, "", CType(roleId, MEvConstants.EMEvUtilizationRoleId),
                                  False, False)
    End Function

    ''' <summary>
    ''' A session-kind value list, the kind that a stored value type of 1 keeps.
    ''' </summary>
    Private Shared Function SessionList() As MEvValueList
        Return New MEvSessionList(Nothing, 3, 1, "Runs", True, True)
    End Function

    ''' <summary>
    ''' The Session type survives only when the stored number is 1 and a session list is given.
    ''' Without a list, or for 2 and 3, the item reads as Generic and drops the list, and
    ''' ValueTypeName follows that outcome.
    ''' </summary>
    <Theory>
    <InlineData(1, True, MEvConstants.EMEvValueTypeId.Session, True)>
    <InlineData(1, False, MEvConstants.EMEvValueTypeId.Generic, False)>
    <InlineData(2, True, MEvConstants.EMEvValueTypeId.Generic, False)>
    <InlineData(3, True, MEvConstants.EMEvValueTypeId.Generic, False)>
    Public Sub OnlyAListOfTheDeclaredKindIsKept(stored As Integer, withSessionList As Boolean, expected As MEvConstants.EMEvValueTypeId, keepsList As Boolean)
        Dim di = Item(stored, If(withSessionList, SessionList(), Nothing), 1)
        Assert.Equal(expected, di.Properties.ValueTypeId)
        Assert.Equal(keepsList, di.Properties.ValueList IsNot Nothing)
        Assert.Equal(If(keepsList, "Session", "Generic"), di.Properties.ValueTypeName)
    End Sub

    ''' <summary>
    ''' Each stored role number maps to a normalized role whose display name can differ from the
    ''' enum name; for example, 4 becomes NotScheduledForWork but is named "Not Scheduled".
    ''' </summary>
    <Theory>
    <InlineData(0, MEvDataItemProperties.NormalizedUtilizationRoleId.Information, "Information")>
    <InlineData(1, MEvDataItemProperties.NormalizedUtilizationRoleId.Production, "Production")>
    <InlineData(2, MEvDataItemProperties.NormalizedUtilizationRoleId.InterruptedProduction, "Interrupted Production")>
    <InlineData(4, MEvDataItemProperties.NormalizedUtilizationRoleId.NotScheduledForWork, "Not Scheduled")>
    <InlineData(9, MEvDataItemProperties.NormalizedUtilizationRoleId.IdleGeneric, "Idle")>
    Public Sub StoredRoleReadsAsItsNormalizedRole(stored As Integer, expected As MEvDataItemProperties.NormalizedUtilizationRoleId, name As String)
        Dim di = Item(1, SessionList(), stored)
        Assert.Equal(expected, di.Properties.NormalizedUtilizationRole)
        Assert.Equal(name, di.Properties.UtilizationRoleName)
    End Sub

    ''' <summary>
    ''' The session history list layout offers a column bound to DncFileName when the identifier
    ''' type is DncFile, and leaves it out for UserId.
    ''' </summary>
    <Theory>
    <InlineData(MEvConstants.EMEvIdentifierObjectTypeId.DncFile, True)>
    <InlineData(MEvConstants.EMEvIdentifierObjectTypeId.UserId, False)>
    Public Sub OnlyAnNcFileIdentifierListsTheNcFileColumns(typeId As MEvConstants.EMEvIdentifierObjectTypeId, listsNcFile As Boolean)
        ' Unlike Item, this passes True and "Program" and varies the identifier type, keeping
        ' value type 1 with a session list.
        Dim di = MEvDataItem.Create(7, 12, "Run", "Run", True, "Program", typeId,
                                    MEvConstants.EMEvIdentifierObjectModeId.Id, MEvConstants.EMEvDataItemTypeId.Singleton,
                                    True, True, MEvConstants.EMEvValueTypeId.Session, SessionList(), False,
                                    MEvConstants.EMEvItemDataTypeId.Text, "", MEvConstants.EMEvUtilizationRoleId.Production,
                                    False, False)
        Dim layout = MEvSessionHistoryListViewData.ColumnDefinitions.Create(di, MEvSessionHistoryListViewData.ColumnDefinitions.TypeId.List)
        Assert.Equal(listsNcFile, layout.Items.Any(Function(c) c.BindingSource = "DncFileName"))
    End Sub

    <Fact>
    Public Sub UnknownRoleHasNoNormalizedRole()
        Dim di = Item(1, SessionList(), 42)
        ' An unmapped role has no normalized value, so reading that property throws, while the
        ' role name still reports the raw number.
        Assert.Throws(Of InvalidOperationException)(Function() di.Properties.NormalizedUtilizationRole)
        Assert.Equal("Undefined Role 42", di.Properties.UtilizationRoleName)
    End Sub

End Class
