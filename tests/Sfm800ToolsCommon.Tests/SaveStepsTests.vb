' The save steps of preprocessing, export and evaluation: the commands each step would send for
' points made here (OleDb itself cannot run on Mono), and the builder each preprocess set type
' reaches.
Public Class SaveStepsTests

#Region "Points made in the test"
    ''' <summary>
    ''' A minimal one-day set in preprocess style that reports no sessions for any role, so the save
    ''' builders can be called without a database.
    ''' </summary>
    Private Class PointsSet
        Inherits ChtByDaysDataPointsSet
        Public Sub New()
            MyBase.New(Nothing, MEvDataPoints.StyleId.Preprocess, Day, Day.AddDays(1), MEvShift.CreateNoShift())
        End Sub
        Public Overrides ReadOnly Property SessionCount(nurid As MEvDataItemProperties.NormalizedUtilizationRoleId) As Integer
            Get
                Return 0
            End Get
        End Property
    End Class

    ''' <summary>
    ''' A bar for one machine, or for none. With Nothing it reports no associated machine tool, and
    ''' the tests show such a bar produces no save entry.
    ''' </summary>
    Private Class MachinePoints
        Inherits ChtByDaysDataPoints
        Private ReadOnly _mt As MachineTool
        Public Sub New(parent As ChtByDaysDataPointsSet, mt As MachineTool)
            MyBase.New(parent, ChtByDaysDataPoint.EDataClass.MachineEvent, 0, Day, Day.AddDays(1), MEvShift.CreateNoShift())
            _mt = mt
        End Sub
        Public Overrides ReadOnly Property BarIdentifier As Object
            Get
                Return _mt.Name
            End Get
        End Property
        Public Overrides ReadOnly Property HasAssociatedMachineTool As Boolean
            Get
                Return _mt IsNot Nothing
            End Get
        End Property
        Public Overrides ReadOnly Property AssociatedMachineTool As MachineTool
            Get
                Return _mt
            End Get
        End Property
        Public Overrides ReadOnly Property SetName As String
            Get
                Return "test"
            End Get
        End Property
        Protected Overrides Sub OnListChanged()
        End Sub
        ''' <summary>
        ''' Fixed flags mark the bar as visible, holding normal points and no exception points.
        ''' </summary>
        Public Overrides ReadOnly Property IsBarVisible As Boolean
            Get
                Return True
            End Get
        End Property
        Public Overrides ReadOnly Property HasExceptionPoints As Boolean
            Get
                Return False
            End Get
        End Property
        Public Overrides ReadOnly Property HasNormalPoints As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Midnight of the test day; every period and session offset counts minutes from it, so minute
    ''' 480 is 08:00.
    ''' </summary>
    Private Shared ReadOnly Day As New Date(2024, 3, 4)
    ''' <summary>
    ''' Machine id 7 named M1. These show up as MachineId 7 and 'M1' in the saved rows, and
    ''' Assert.Same compares against this instance.
    ''' </summary>
    Private ReadOnly M1 As MachineTool = MachineTool.Create(7, "M1", False, 0D, 0D, 0D, 0, False)

    ' One period of the day, from..to in minutes after midnight, with the given session points.
    Private Shared Function Period(fromMinute As Integer, toMinute As Integer, role As MEvConstants.EMEvUtilizationRoleId, ParamArray sessions As MEvSessionDataPoint()) As ChtByDaysDataPoint
        ' Collects the session points the period covers; it is empty when none are given.
        Dim bdps As New ChtDataPoints
        For Each s In sessions
            bdps.Add(s)
        Next
        Dim st = Day.AddMinutes(fromMinute)
        Dim en = Day.AddMinutes(toMinute)
        ' Duration is end minus start; for example, Period(60, 63) spans 01:00 to 01:03, which is
        ' 180 s.
        Return ChtByDaysDataPoint.Create(ChtByDaysDataPoint.EDataClass.MachineEvent, Day, st, en, en - st, Cht7DayDataCategory.Empty(),
                                         role, st, en - st, bdps, False, MEvSessionDataPoints.GetInShiftStatusResult.InShift)
    End Function

    Private Shared Sub SetPrivate(o As Object, name As String, value As Object)
        ' Calls the non-public setter of a public property. If the property or its setter is
        ' missing, GetProperty or GetSetMethod returns Nothing and the call fails with
        ' NullReferenceException.
        o.GetType().GetProperty(name).GetSetMethod(True).Invoke(o, New Object() {value})
    End Sub

    ' A closed session (MachEv2 record) running from..to in minutes after midnight.
    Private Shared Function Session(id As Integer, fromMinute As Integer, toMinute As Integer, jobNumber As String) As MEvSessionDataPoint
        ' The record comes from its non-public parameterless constructor, and its fields are then
        ' set one by one.
        Dim r = DirectCast(Activator.CreateInstance(GetType(MEvDataRecord), True), MEvDataRecord)
        SetPrivate(r, "Id", id)
        ' A session close record is stamped at the session's end, and the elapsed start is set
        ' below.
        SetPrivate(r, "DateTimeStamp", Day.AddMinutes(toMinute))
        SetPrivate(r, "DateTimeStampExists", True)
        SetPrivate(r, "JobNumber", jobNumber)
        r.Value.TypeId = MEvConstants.EMEvValueTypeId.Session
        r.Value.RoleId = MEvConstants.EMEvValueRoleId.SessionClose
        ' For example, Session(42, 480, 600) runs from 08:00 to 10:00 with 7200 s, the
        ' TotalCycleTimeInSeconds the performance test expects.
        r.ElapsedTime.UpdateStartTime(Day.AddMinutes(fromMinute))
        r.ElapsedTime.UpdateTotalSeconds((toMinute - fromMinute) * 60)
        Dim sdp = MEvSessionDataPoint.CreateUncategorized(r, MEvShift.CreateNoShift())
        ' Sets the private m_DataItem field declared on MEvDataPoint, so the point carries data
        ' item 5.
        GetType(MEvDataPoint).GetField("m_DataItem", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(sdp, MEvDataItem.Create(5))
        Return sdp
    End Function

    ''' <summary>
    ''' Appends the points to the M1 bar, then adds a second bar with no machine to check that it
    ''' yields nothing.
    ''' </summary>
    Private Function MakeSet(ParamArray points As ChtByDaysDataPoint()) As PointsSet
        Dim oSet As New PointsSet
        Dim bar As New MachinePoints(oSet, M1)
        For Each p In points
            bar.Append(p)
        Next
        oSet.DataPointsSet.Add(bar)
        oSet.DataPointsSet.Add(New MachinePoints(oSet, Nothing)) ' a bar with no machine saves nothing
        Return oSet
    End Function

    ' "INSERT INTO [T] (a, b)" + "VALUES (1, 'x')" → table name and column → value.
    Private Shared Function ParseInsert(sql As String, ByRef table As String) As Dictionary(Of String, String)
        ' Singleline lets the pattern cross the CRLF between the column list and VALUES.
        Dim m = Text.RegularExpressions.Regex.Match(sql, "^INSERT INTO \[(\w+)\] \((.*)\)\s*VALUES \((.*)\)\s*$", Text.RegularExpressions.RegexOptions.Singleline)
        Assert.True(m.Success, sql)
        table = m.Groups(1).Value
        ' Splitting on ", " pairs columns with values only when no value itself contains ", ";
        ' otherwise the length check below fails.
        Dim cols = m.Groups(2).Value.Split({", "}, StringSplitOptions.None)
        Dim vals = m.Groups(3).Value.Split({", "}, StringSplitOptions.None)
        Assert.Equal(cols.Length, vals.Length)
        Dim d As New Dictionary(Of String, String)
        For i = 0 To cols.Length - 1
            ' Keys lose their brackets, but values stay raw SQL literals, so strings keep their
            ' quotes, as in 'M1'.
            d.Add(cols(i).Trim("["c, "]"c), vals(i))
        Next
        Return d
    End Function
#End Region

    ''' <summary>
    ''' With default parameters, a 3 min idle stop counts as small and a 10 min stop as long.
    ''' </summary>
    <Fact>
    Public Sub OEEReportSavesOneRowPerPointOfEachMachineSplittingIdleBySmallStopLimit()
        Dim small = Period(60, 63, MEvConstants.EMEvUtilizationRoleId.IdleGeneric)
        Dim longStop = Period(63, 73, MEvConstants.EMEvUtilizationRoleId.IdleGeneric)
        Dim saves = New MEvDataRecords().BuildPreprocessOEESaveDataCommands(New ChartParameters(), New Feedback(), MakeSet(small, longStop), Nothing, False)

        ' A single entry: the bar without a machine adds none.
        Dim mc = Assert.Single(saves)
        Assert.Same(M1, mc.MachineTool)
        Assert.Same(small, mc.FirstDataPoint) ' stale rows are cleaned from here
        Assert.Equal(2, mc.Points.Count)
        Dim table As String = Nothing
        Dim row1 = ParseInsert(Assert.Single(mc.Points(0)), table)
        Assert.Equal("OEEData", table)
        Assert.Equal("7", row1("MachineId"))
        Assert.Equal("'M1'", row1("MachineName"))
        ' Expected dates are formatted with the same SQLDateTime helper, so the literal format is
        ' not fixed here.
        Assert.Equal(Sfm800DbStructure.Common.SQLDateTime(Day.AddMinutes(60)), row1("Start"))
        Assert.Equal(Sfm800DbStructure.Common.SQLDateTime(Day.AddMinutes(63)), row1("Finish"))
        Assert.Equal("180", row1("ElapsedSeconds"))
        Assert.Equal("180", row1("IdleSmallStopElapsedSeconds"))
        Assert.Equal("0", row1("IdleLongStopElapsedSeconds"))
        Dim row2 = ParseInsert(Assert.Single(mc.Points(1)), table)
        ' The 63 to 73 minute stop is 600 s, all of it counted as long.
        Assert.Equal("600", row2("IdleElapsedSeconds"))
        Assert.Equal("0", row2("IdleSmallStopElapsedSeconds"))
        Assert.Equal("600", row2("IdleLongStopElapsedSeconds"))
    End Sub

    <Fact>
    Public Sub OEEDataMarksEachSessionOfAPointInTheMachineEventTable()
        Dim s = Session(41, 480, 540, "J1")
        Dim p = Period(480, 540, MEvConstants.EMEvUtilizationRoleId.Production, s)
        Dim saves = New MEvDataRecords().BuildPreprocessOEESaveDataCommands(New ChartParameters(), New Feedback(), MakeSet(p), Nothing, True)

        ' One point yields two commands: the OEEData row, then one MachEv2OEEData link row for its
        ' session.
        Dim commands = Assert.Single(Assert.Single(saves).Points)
        Assert.Equal(2, commands.Count)
        Dim table As String = Nothing
        Dim row = ParseInsert(commands(0), table)
        Assert.Equal("OEEData", table)
        Assert.Equal("1", row("ActiveSessionCount"))
        Dim link = ParseInsert(commands(1), table)
        Assert.Equal("MachEv2OEEData", table)
        ' The link carries the session record's id 41 and the machine id; its Start and Finish
        ' match the point and session, which share the 08:00 to 09:00 span here.
        Assert.Equal("41", link("DataRecordId"))
        Assert.Equal("7", link("MachineId"))
        Assert.Equal(Sfm800DbStructure.Common.SQLDateTime(Day.AddMinutes(480)), link("Start"))
        Assert.Equal(Sfm800DbStructure.Common.SQLDateTime(Day.AddMinutes(540)), link("Finish"))
    End Sub

    ''' <summary>
    ''' A session from 08:00 to 10:00 covered by two hour-long points is saved once.
    ''' </summary>
    <Fact>
    Public Sub PerformanceSavesASessionSpanningSeveralPointsOnce()
        Dim s = Session(42, 480, 600, "J7")
        Dim saves = New MEvDataRecords().BuildPreprocessPerformanceSaveDataCommands(New ChartParameters(), New Feedback(),
                        MakeSet(Period(480, 540, MEvConstants.EMEvUtilizationRoleId.Production, s),
                                Period(540, 600, MEvConstants.EMEvUtilizationRoleId.Production, s)), Nothing, True)

        ' Only one points entry comes back, even though two points hold the session.
        Dim commands = Assert.Single(Assert.Single(saves).Points)
        Dim table As String = Nothing
        Dim row = ParseInsert(commands(0), table)
        Assert.Equal("PerformanceData", table)
        Assert.Equal("7", row("MachineId"))
        Assert.Equal(Sfm800DbStructure.Common.SQLDateTime(Day.AddMinutes(480)), row("Start"))
        ' Start and Finish are the session's own span, 480 to 600 minutes, and 120 min = 7200 s is
        ' the cycle time.
        Assert.Equal(Sfm800DbStructure.Common.SQLDateTime(Day.AddMinutes(600)), row("Finish"))
        Assert.Equal("'J7'", row("JobNumber"))
        Assert.Equal("7200", row("TotalCycleTimeInSeconds"))
        Dim link = ParseInsert(commands(1), table)
        Assert.Equal("MachEv2PerformanceData", table)
        Assert.Equal("42", link("DataRecordId"))
    End Sub

    ' SQL literals take a decimal point whatever the culture.
    <Fact>
    Public Sub PerformanceWritesItsDecimalsWithAPointInACommaCulture()
        ' The culture is switched to de-DE, whose decimal separator is a comma, and the Finally
        ' block restores it even when an assertion fails.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim s = Session(42, 480, 600, "J7")
            Dim saves = New MEvDataRecords().BuildPreprocessPerformanceSaveDataCommands(New ChartParameters(), New Feedback(),
                            MakeSet(Period(480, 600, MEvConstants.EMEvUtilizationRoleId.Production, s)), Nothing, True)

            Dim table As String = Nothing
            Dim row = ParseInsert(Assert.Single(Assert.Single(saves).Points)(0), table)
            ' The Performance value must be digits, a point, then digits.
            Assert.Matches("^\d+\.\d+$", row("Performance"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    ''' <summary>
    ''' An incremental interval starting at 01:03 drops the 60 to 63 minute point, which ends
    ''' exactly at that start, and keeps the 63 to 73 minute point.
    ''' </summary>
    <Fact>
    Public Sub IncrementalIntervalSavesOnlyPointsEndingAfterItsStart()
        Dim drs As New MEvDataRecords()
        Dim cps As New ChartParameters()
        Dim uf As New Feedback()
        ' The same Feedback is passed for all three feedback arguments.
        Dim interval = OEEDataPerformanceDataInterval.Create(drs, uf, uf, uf, cps, Day, MEvShift.CreateNoShift())
        ' The interval type and start are forced through their private setters so no database is
        ' needed to derive them.
        SetPrivate(interval, "IntervalTypeId", OEEDataPerformanceDataInterval.EIntervalTypeId.Incremental)
        SetPrivate(interval, "IntervalStart", MEvStartEndDateTime.CreateDateTime(MEvStartEndDateTime.ETypeId.Start, Day.AddMinutes(63)))
        Dim kept = Period(63, 73, MEvConstants.EMEvUtilizationRoleId.IdleGeneric)

        Dim saves = drs.BuildPreprocessOEESaveDataCommands(cps, uf, MakeSet(Period(60, 63, MEvConstants.EMEvUtilizationRoleId.IdleGeneric), kept), interval, True)

        Dim mc = Assert.Single(saves)
        Assert.Single(mc.Points)
        ' FirstDataPoint is the first point kept, not the first point in the bar.
        Assert.Same(kept, mc.FirstDataPoint)
    End Sub

    <Fact>
    Public Sub StatusExportWritesTheMachineRowOfStatusMachine()
        Dim row = MEvStatusRow.CreateStandardRow(1, Nothing, MEvStatusRow.EStandardRowId.OEE)
        ' Returns three statements: a SELECT to find an existing row, an INSERT, and an UPDATE,
        ' all keyed by the same criteria.
        Dim q = row.SaveOEEDataQueries(Day, M1, New ChtByDaysDataPointsSets())

        Dim criteria = "WHERE [MachineId] = 7 AND [Program] = 'baserecord'"
        Assert.Equal("SELECT * FROM [StatusMachine] " & criteria, q(0))
        Dim table As String = Nothing
        Dim ins = ParseInsert(q(1), table)
        Assert.Equal("StatusMachine", table)
        Assert.Equal("'M1'", ins("Machine"))
        Assert.Equal(Sfm800DbStructure.Common.SQLDateTime(Day), ins("LastUpdated"))
        ' The payload is JSON written as one SQL string literal, beginning with the machine name.
        Assert.StartsWith("'{""Machine"":""M1""", ins("Payload"))
        Assert.StartsWith("UPDATE [StatusMachine] SET [MachineId]=7, [Machine]='M1', [Program]='baserecord', ", q(2))
        Assert.EndsWith(criteria, q(2))
    End Sub

    <Fact>
    Public Sub ActiveProgramsWriteTheWorkstationRowOfStatusWorkstation()
        Dim ws = WorkstationStatus.Create(New Workstations())
        ' Uses an empty workstation list and builds the status for workstation 3 named W3 at the
        ' test day.
        Dim q = ws.SaveInstancesQueries(Workstation.Create(3, "W3"), Day)

        Dim criteria = "WHERE [WorkstationId] = 3 AND [Program] = 'workstations'"
        Assert.Equal("SELECT * FROM [StatusWorkstation] " & criteria, q(0))
        Dim table As String = Nothing
        Dim ins = ParseInsert(q(1), table)
        Assert.Equal("StatusWorkstation", table)
        Assert.Equal("'W3'", ins("Workstation"))
        ' With no active programs, the payload reports the runtime as stopped.
        Assert.Contains("""Runtime"":""stopped""", ins("Payload"))
        Assert.StartsWith("UPDATE [StatusWorkstation] SET [WorkstationId]=3, ", q(2))
        Assert.EndsWith(criteria, q(2))
    End Sub

    <Fact>
    Public Sub SqlServerArchiveCopiesTheSupportTableIntoTheArchiveDatabase()
        Dim cps As New ChartParameters()
        ' Only the source provider and support table name are set; the archive database name comes
        ' from the connection string.
        SetPrivate(cps, "SourceDbProviderId", Sfm800DbStructure.DbConfiguration.EProvider.SqlServer)
        SetPrivate(cps, "SupportTableName", "Shifts")
        ' The catalog HistArch is taken from Initial Catalog. Any existing copy is dropped first,
        ' then SELECT INTO recreates the table from the source.
        Assert.Equal("IF OBJECT_ID(N'[HistArch].dbo.[Shifts]') IS NOT NULL DROP TABLE [HistArch].dbo.[Shifts]; SELECT * INTO [HistArch].dbo.[Shifts] FROM [Shifts]",
                     cps.GetArchiveDataSupportTableCommand("Provider=SQLOLEDB;Data Source=srv;Initial Catalog=HistArch;Integrated Security=SSPI"))
    End Sub

    ' The preprocess set types reach a machine preprocess builder (which then needs the machine
    ' list of the database, so it throws here); the evaluation ones take the machines from cps.
    <Theory>
    <InlineData(ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.PreprocessGeneral, "BuildMachinePreprocess")>
    <InlineData(ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.PreprocessOEEReport, "BuildMachinePreprocess")>
    <InlineData(ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId.PreprocessOEEData, "BuildMachinePreprocessOEEData")>
    Public Sub PreprocessSetTypeReachesItsBuilder(typeId As ChtByDaysDataPointsSet.EChtByDaysDataPointsSetTypeId, builder As String)
        ' BuildByDaysDataPointsSet is private, so it is reached by reflection, and the thrown
        ' exception arrives wrapped in TargetInvocationException.
        Dim build = GetType(MEvDataRecords).GetMethod("BuildByDaysDataPointsSet", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim ex = Assert.ThrowsAny(Of TargetInvocationException)(
            Sub() build.Invoke(New MEvDataRecords(), New Object() {New Feedback(), New ChartParameters(), typeId, Day, MEvShift.CreateNoShift(), Nothing}))
        ' Lists the method names on the inner exception's stack, starting with the method that
        ' threw; a frame without a method gives an empty string.
        Dim frames = New Diagnostics.StackTrace(ex.InnerException, False).GetFrames().Select(Function(f) If(f.GetMethod()?.Name, "")).ToList()
        Dim idx = frames.IndexOf("BuildByDaysDataPointsSet")
        Assert.True(idx > 0, ex.InnerException.ToString())
        ' The frame just before BuildByDaysDataPointsSet is the builder it called, and idx > 0
        ' ensures such a frame exists.
        Assert.Equal(builder, frames(idx - 1))
    End Sub

End Class
