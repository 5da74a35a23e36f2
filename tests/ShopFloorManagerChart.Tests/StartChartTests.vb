''' <summary>
''' The start on a command file made here, for each function up to its first database call (the chart
''' window: up to ChartAreas.Add), where Mono throws NotImplementedException.
''' </summary>
Public Class StartChartTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder under a new Guid, so runs do not share command,
    ''' status or signal files.
    ''' </summary>
    Private ReadOnly strFolder As String = IO.Path.Combine(IO.Path.GetTempPath(), "sfmchart" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Inserted into every command file as its primary and history connection strings.
    ''' </summary>
    Private Const strcDbs As String =
        "<PrimaryConnectionString>Provider=SQLOLEDB;Data Source=localhost;Initial Catalog=Sfm800</PrimaryConnectionString>" &
        "<HistoryConnectionString>Provider=SQLOLEDB;Data Source=localhost;Initial Catalog=Sfm800History</HistoryConnectionString>"

    Public Sub New()
        IO.Directory.CreateDirectory(strFolder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete also removes the status and signal files that a run wrote.
        IO.Directory.Delete(strFolder, True)
    End Sub

    Private Function InFolder(strName As String) As String
        Return IO.Path.Combine(strFolder, strName)
    End Function

    ''' <summary>
    ''' Writes the command file and passes its path to the program's entry point, returning the exit
    ''' code.
    ''' </summary>
    Private Function Run(strCommands As String) As Integer
        IO.File.WriteAllText(InFolder("command.xml"), strCommands)
        Return StartChart.Main({InFolder("command.xml")})
    End Function

    <Theory>
    <InlineData("<ShopReport DbProviderId=""SqlServer"" />")>
    Public Sub CommandFileOfNoFunctionEndsTheProgram(strCommands As String)
        ' A root that names no function exits with 1, and so does a call with no arguments.
        Assert.Equal(1, Run(strCommands))
        Assert.Equal(1, StartChart.Main({}))
    End Sub

    ''' <summary>
    ''' The test fills in {1} and {2}, so each batch function writes its status and looks for its
    ''' abort file inside the test folder.
    ''' </summary>
    <Theory>
    <InlineData("<ShopPreprocessReportData PreprocessMode=""OverallOEE"" SourceDbProviderId=""SqlServer"" TargetDbProviderId=""SqlServer"">{0}" &
                "<TargetConnectionString>Provider=SQLOLEDB;Data Source=localhost</TargetConnectionString>" &
                "<PreprocessFileName>{1}</PreprocessFileName><PreprocessFileNameAbort>{2}</PreprocessFileNameAbort></ShopPreprocessReportData>")>
    <InlineData("<ShopArchivePurge SourceDbProviderId=""SqlServer"">{0}" &
                "<Action Id=""PurgeData"" ThresholdDate=""2024-01-01"" DateTimeStampField=""EventTime"" DataTypeId=""MachineEvent"" DataTypeName=""Events"" TableName=""MachEv2"" />" &
                "<HistArchConnectionString>Provider=SQLOLEDB;Data Source=localhost</HistArchConnectionString><DatabaseDataPath>x</DatabaseDataPath>" &
                "<ArchivePurgeFileNameStatus>{1}</ArchivePurgeFileNameStatus><ArchivePurgeFileNameAbort>{2}</ArchivePurgeFileNameAbort></ShopArchivePurge>")>
    Public Sub BatchFunctionReportsTheFailureInItsStatusFile(strCommands As String)
        ' Exit code 2 marks the failed run, and the status file records StatusId -2 as an
        ' attribute.
        Assert.Equal(2, Run(String.Format(strCommands, strcDbs, InFolder("status.xml"), InFolder("abort.txt"))))
        Assert.Equal("-2", XElement.Load(InFolder("status.xml")).@StatusId)
    End Sub

    <Theory>
    <InlineData("ShopExportEventStatus", "Status")>
    <InlineData("ShopEvaluateOEEDataPerformanceData", "Machine")>
    Public Sub ExportAndEvaluateReportTheEndInTheSignalFile(strRoot As String, strRow As String)
        Dim strSignal As String = InFolder("signal.xml")
        ' The signal file exists before the run, with id 7 and no machine, and the run rewrites it
        ' with its end state.
        IO.File.WriteAllText(strSignal, "<SfmChartExecutionSignal><SignalId>7</SignalId><HasMachine>false</HasMachine></SfmChartExecutionSignal>")
        Assert.Equal(2, Run(String.Format("<{0} DbProviderId=""SqlServer"">{1}<SignalFilename>{2}</SignalFilename>" &
                                          "<Status RowTypeId=""Standard"" StandardRowId=""{3}"" MachineId=""1"" DataItemKey=""ME2DI:1"" /></{0}>",
                                          strRoot, strcDbs, strSignal, strRow)))
        Dim x As XElement = XElement.Load(strSignal)
        ' Both functions leave StatusId -1 and a description that starts with Failed.
        Assert.Equal("-1", x.<StatusId>.Value)
        Assert.StartsWith("Failed", x.<StatusDescription>.Value)
    End Sub

    ' The signal file is found by its trimmed name and keeps the machine flag that ToXML writes.
    <Fact>
    Public Sub ExportKeepsTheMachineOfItsSignalFile()
        Dim strSignal As String = InFolder("signal.xml")
        IO.File.WriteAllText(strSignal, "<SfmChartExecutionSignal><SignalId>7</SignalId><HasMachine>1</HasMachine><MachineId>1</MachineId><MachineName>M1</MachineName></SfmChartExecutionSignal>")
        ' The file name is padded with spaces, and the exit code is not checked here.
        Run(String.Format("<ShopExportEventStatus DbProviderId=""SqlServer"">{0}<SignalFilename> {1} </SignalFilename>" &
                          "<Status RowTypeId=""Standard"" StandardRowId=""Status"" MachineId=""1"" DataItemKey=""ME2DI:1"" /></ShopExportEventStatus>",
                          strcDbs, strSignal))
        Dim x As XElement = XElement.Load(strSignal)
        Assert.Equal("-1", x.<StatusId>.Value)
        Assert.Equal("1", x.<HasMachine>.Value)
    End Sub

    <Fact>
    Public Sub DisplayChartShowsItsWindowAndTheFailureThenEnds()
        Dim seen As New List(Of String)
        Dim intResult As Integer = -1
        ' The chart runs on its own thread so that this thread can watch the open windows;
        ' intResult stays -1 until Run returns.
        Dim t As New Threading.Thread(Sub() intResult = Run("<ShopChart ChartType=""Machine7Day"" DbProviderId=""SqlServer"">" & strcDbs &
            "<Filter Use=""true""><Report3Filter><MachineSelection Enabled=""true""><Machine>MACH:1</Machine></MachineSelection></Report3Filter></Filter></ShopChart>"))
        ' Windows Forms needs a single-threaded apartment for the chart window and the message
        ' box.
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()
        ' Notes each window's type and title, and answers the message box.
        Do While t.Join(200) = False
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                ' Form properties are read through Invoke, on the thread that owns the form.
                Dim strWindow As String = CStr(f.Invoke(Function() f.GetType().Name & ": " & f.Text))
                If Not seen.Contains(strWindow) Then seen.Add(strWindow)
                ' Closing the message box lets the run go on, and the chart form is left for the
                ' program to close.
                If TypeOf f IsNot ChartForm Then f.Invoke(Sub() f.Close())
            Next
        Loop
        Assert.Equal(2, intResult)
        ' The order of the list shows that the chart window appeared before the error box.
        Assert.Equal({"ChartForm: ShopChart 7-Day Report", "MessageBoxForm: An error happened"}, seen)
    End Sub

End Class
