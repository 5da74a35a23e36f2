' The NC-file transfer chart (ChartType DncFileTransfer) after its query: LogDncFiles rows read by
' the program's reader, grouped by transfer id and laid out in the 7-day cells.
<Collection("Utility.Parameters")>
Public Class FileTransferChartTests

    Private Shared Function ReadPoint(serial As Integer, action As NcFileHistoryRecord.EActionId, stamp As DateTime, transferId As String) As NcFileTransferDataPoint
        Dim t As New DataTable()
        t.Columns.Add("Serial", GetType(Integer))
        t.Columns.Add("Action", GetType(Integer))
        t.Columns.Add("DateTimeStamp", GetType(DateTime))
        t.Columns.Add("FileTransferId", GetType(String))
        t.Rows.Add(serial, CInt(action), stamp, transferId)
        Using r As DataTableReader = t.CreateDataReader()
            r.Read()
            Return NcFileTransferDataPoint.CreateUncategorized(NcFileHistoryRecord.ReadFromDataRecord(r), MEvShift.CreateNoShift())
        End Using
    End Function

    ' The 1-day query's actions: a download begun by the other-file receive and completed by the
    ' NC program send, an upload begun by the other-file send and completed by the NC program get.
    <Fact>
    Public Sub EachTransferLandsInItsSeriesFromItsBeginToItsCompletion()
        Dim path As String = IO.Path.GetTempFileName()
        IO.File.WriteAllText(path, "<ShopChart ChartType=""DncFileTransfer"" DbProviderId=""Jet40"">" &
                             "<PrimaryConnectionString>p</PrimaryConnectionString>" &
                             "<HistoryConnectionString>h</HistoryConnectionString></ShopChart>")
        Try
            Utility.Parameters = ChartParameters.Parse(path)
        Finally
            IO.File.Delete(path)
        End Try
        Dim points As NcFileTransferDataPoints = NcFileTransferDataPoints.Create(MEvDataPoints.StyleId.SevenDay, #1/10/2024 12:00:00 PM#)
        points.Add(ReadPoint(1, NcFileHistoryRecord.EActionId.ReceiveOtherFile, #1/8/2024 9:00:00 AM#, "D"))
        points.Add(ReadPoint(2, NcFileHistoryRecord.EActionId.NcProgramSend, #1/8/2024 9:30:00 AM#, "D"))
        points.Add(ReadPoint(3, NcFileHistoryRecord.EActionId.SendOtherFile, #1/8/2024 10:00:00 AM#, "U"))
        points.Add(ReadPoint(4, NcFileHistoryRecord.EActionId.NcProgramGet, #1/8/2024 10:20:00 AM#, "U"))

        Dim transfers = points.Make7DayDataPointsSet(#1/10/2024 12:00:00 PM#).DataPointsSet.
            SelectMany(Function(day) day.Points).Where(Function(p) p.Category IsNot Nothing AndAlso p.Category.Number > 0).
            Select(Function(p) Tuple.Create(CType(p.Category.Number, NcFileTransferDataPoint.ESeriesCategory), p.ActualStartTime, p.EndTime)).ToArray()

        Assert.Equal({Tuple.Create(NcFileTransferDataPoint.ESeriesCategory.DownloadThisMemory, #1/8/2024 9:00:00 AM#, #1/8/2024 9:30:00 AM#),
                      Tuple.Create(NcFileTransferDataPoint.ESeriesCategory.UploadThis, #1/8/2024 10:00:00 AM#, #1/8/2024 10:20:00 AM#)}, transfers)
    End Sub

End Class
