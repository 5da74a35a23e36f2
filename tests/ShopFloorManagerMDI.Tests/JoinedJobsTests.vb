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

    ''' <summary>
    ''' No window's markup wires a handler that its code also wires with Handles, which would run
    ''' it twice per event. The markup and code files are copied next to the tests.
    ''' </summary>
    <Fact>
    Public Sub Markup_WiresNoHandlerThatHandlesAlsoWires()
        Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Markup")
        Dim files As String() = Directory.GetFiles(folder, "*.xaml", SearchOption.AllDirectories)
        Assert.NotEmpty(files)
        Dim twice As New List(Of String)
        For Each xaml As String In files
            Dim code As String = File.ReadAllText(xaml & ".vb")
            For Each a As Xml.Linq.XAttribute In Xml.Linq.XDocument.Load(xaml).Descendants.Attributes
                If Text.RegularExpressions.Regex.IsMatch(code, "Sub " & Text.RegularExpressions.Regex.Escape(a.Value) & "\(.*\) Handles ") Then
                    twice.Add(Path.GetFileName(xaml) & ": " & a.Value)
                End If
            Next
        Next
        Assert.Empty(twice)
    End Sub
End Class
