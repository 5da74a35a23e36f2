' Things the 004 tests make for themselves: chart parameters read from a command file, MachEv2
' rows read through the program's own reader, and a feedback that never finishes.
Friend Module SessionTestData

    Friend Function LoadChartParameters() As ChartParameters
        Dim path As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(path, "<ShopChart ChartType=""Machine7Day"" DbProviderId=""Jet40"">" &
                             "<PrimaryConnectionString>p</PrimaryConnectionString>" &
                             "<HistoryConnectionString>h</HistoryConnectionString></ShopChart>")
        Try
            Return ChartParameters.Parse(path)
        Finally
            IO.File.Delete(path)
        End Try
    End Function

    ''' <summary>
    ''' One row: a record with the given role and timestamp whose elapsed time starts at runStart.
    ''' </summary>
    Friend Function ReadRecord(id As Integer, roleId As MEvConstants.EMEvValueRoleId, stamp As DateTime, runStart As DateTime) As MEvDataRecord
        Dim t As New DataTable()
        t.Columns.Add("Id", GetType(Integer))
        t.Columns.Add("ValueRoleId", GetType(Integer))
        t.Columns.Add("DateTimeStamp", GetType(DateTime))
        t.Columns.Add("ElapsedTimeStartTime", GetType(DateTime))
        t.Rows.Add(id, CInt(roleId), stamp, runStart)
        Using r As DataTableReader = t.CreateDataReader()
            r.Read()
            Return MEvDataRecord.ReadFromDataRecord(r, Nothing, 1)
        End Using
    End Function

    Friend Function Session(id As Integer, runStart As DateTime, runEnd As DateTime) As MEvSessionDataPoint
        Return MEvSessionDataPoint.CreateUncategorized(ReadRecord(id, MEvConstants.EMEvValueRoleId.SessionClose, runEnd, runStart), MEvShift.CreateNoShift())
    End Function

    Friend Class Feedback
        Inherits UserFeedback
        Public Overrides Sub UpdateIssue(strText As String)
        End Sub
        Public Overrides Sub UpdateIssue(strText As String, backColor As Drawing.Color)
        End Sub
        Public Overrides Sub UpdateStatus(strText As String)
        End Sub
        Public Overrides Sub Message(strMessage As String, Optional strTitle As String = "")
        End Sub
        Public Overrides Sub Message(ex As Exception)
        End Sub
        Public Overrides Sub UpdateDataItemCount(item As MEvDataItem, count As Integer, total As Integer)
        End Sub
        Public Overrides Sub UpdateMachineCount(item As MachineTool, count As Integer, total As Integer)
        End Sub
        Public Overrides Sub UpdateRetrievedRecordCount(count As Integer)
        End Sub
        Public Overrides Sub UpdateMergedDataCount(count As Integer, total As Integer)
        End Sub
        Public Overrides Sub UpdateProcessedSets(setName As String, count As Integer, total As Integer)
        End Sub
        Public Overrides Sub UpdateProcessedCount(count As Integer, total As Integer)
        End Sub
        Public Overrides Sub UpdateElapsedTimeSegments(count As Integer)
        End Sub
        Public Overrides Sub UpdateSavedPoints(count As Integer, total As Integer)
        End Sub
        Public Overrides Sub UpdateFlush()
        End Sub
        Public Overrides Sub UpdateAfterStatusIdChange()
        End Sub
        Protected Overrides Sub PostFeedback(rule As EPostRule)
        End Sub
    End Class

End Module

' Utility.Parameters (and with it Common.DbConfig) is process-wide; every test class that sets it
' is in this collection.
<Collection("Utility.Parameters")>
Public Class SessionDataPointsTests

    ' Each set's window is the seven days ending on its update day; the merge spans both windows
    ' and puts the secondary sessions between the primary ones by start.
    <Fact>
    Public Sub Merge_OrdersSessionsByStartAndSpansBothWindows()
        Utility.Parameters = SessionTestData.LoadChartParameters()
        Dim shift As MEvShift = MEvShift.CreateNoShift()
        Dim primary As MEvSessionDataPoints = MEvSessionDataPoints.Create(MEvDataPoints.StyleId.SevenDay, #1/8/2024 12:00:00 PM#, shift, Nothing)
        Dim secondary As MEvSessionDataPoints = MEvSessionDataPoints.Create(MEvDataPoints.StyleId.SevenDay, #1/10/2024 12:00:00 PM#, shift, Nothing)
        primary.Add(SessionTestData.Session(1, #1/8/2024 8:00:00 AM#, #1/8/2024 9:00:00 AM#))
        primary.Add(SessionTestData.Session(2, #1/8/2024 10:00:00 AM#, #1/8/2024 11:00:00 AM#))
        secondary.Add(SessionTestData.Session(3, #1/8/2024 9:00:00 AM#, #1/8/2024 9:30:00 AM#))
        secondary.Add(SessionTestData.Session(4, #1/8/2024 7:00:00 AM#, #1/8/2024 7:30:00 AM#))

        Dim merged As MEvSessionDataPoints = primary.Merge(New SessionTestData.Feedback(), secondary, #1/10/2024 12:00:00 PM#, shift)

        Assert.Equal(#1/2/2024#, merged.StartDateTime.DateTimeStamp)
        Assert.Equal(#1/11/2024#, merged.EndDateTime.DateTimeStamp)
        Assert.Equal({4, 1, 3, 2}, merged.Items.Select(Function(p) p.EvDataRecord.Id).ToArray())
        Assert.Equal(2, primary.Items.Count)
    End Sub

    ' A failed first load of the session lists (the database not reached) is tried again.
    <Fact>
    Public Sub SessionListsLoadAgainAfterAFailedLoad()
        Utility.Parameters = SessionTestData.LoadChartParameters()
        Dim lists As New MEvSessionLists()
        Assert.Throws(Of NotImplementedException)(Sub() lists.Refresh())
        Assert.Throws(Of NotImplementedException)(Sub() lists.Refresh())
    End Sub

End Class
