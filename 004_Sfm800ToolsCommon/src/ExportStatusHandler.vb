''' <summary>
''' Builds and stores machine status export data for each status timespan, or reports active
''' programs, for a records object. The shared entry points reject a Nothing records or parameters
''' object and run one short-lived handler per call. The status path evaluates every
''' EExportStatusTimespan value in enum order and announces each one in the signal file. For each,
''' Records.BuildExportEventStatus fills a points set, which is kept in PointsSets by timespan, and
''' all sets then go to Records.SaveExportEventStatus. The program report updates the workstation
''' status and marks the feedback Completed or Failed by the result.
''' </summary>
Public Class ExportStatusHandler
    Public Shared Sub EvaluateAndSaveStatus(ByVal oRecords As MEvDataRecords, ByVal uf As UserFeedback, ByVal cps As ChartParameters)
        If oRecords Is Nothing Then
            Throw New ArgumentNullException("oRecords")
        End If
        If cps Is Nothing Then
            Throw New ArgumentNullException("cps")
        End If
        Dim oHandler As New ExportStatusHandler(oRecords, uf, cps)
        If oHandler IsNot Nothing Then
            oHandler.EvaluateAndSaveStatus()
        End If
    End Sub

    Public Shared Sub ReportActivePrograms(ByVal oRecords As MEvDataRecords, ByVal uf As UserFeedback, ByVal cps As ChartParameters)
        If oRecords Is Nothing Then
            Throw New ArgumentNullException("oRecords")
        End If
        If cps Is Nothing Then
            Throw New ArgumentNullException("cps")
        End If
        Dim oHandler As New ExportStatusHandler(oRecords, uf, cps)
        If oHandler IsNot Nothing Then
            oHandler.ReportActivePrograms()
        End If
    End Sub

    Protected Function ReportActivePrograms() As Boolean
        ' The run ends with the result, as SaveExportEventStatus ends a status export.
        Dim bResult As Boolean = modUtility.MyData.WorkstationStatus.Update(Me.Feedback)
        Me.Feedback.StatusId = If(bResult, UserFeedback.EStatus.Completed, UserFeedback.EStatus.Failed)
        Return bResult
    End Function

    ''' <summary>
    ''' SaveStatus runs only after every timespan has been evaluated, so a partial collection is
    ''' never saved.
    ''' </summary>
    Protected Function EvaluateAndSaveStatus() As Boolean
        If Me.EvaluateStatus() Then
            Return Me.SaveStatus()
        Else
            Return False
        End If
    End Function

    Private _Records As MEvDataRecords = Nothing
    Public Property Records As MEvDataRecords
        Get
            Return _Records
        End Get
        Private Set(ByVal value As MEvDataRecords)
            _Records = value
        End Set
    End Property

    Private _Feedback As UserFeedback = Nothing
    Public Property Feedback As UserFeedback
        Get
            Return _Feedback
        End Get
        Private Set(ByVal value As UserFeedback)
            _Feedback = value
        End Set
    End Property

    Private _Parameters As ChartParameters = Nothing
    Public Property Parameters As ChartParameters
        Get
            Return _Parameters
        End Get
        Private Set(ByVal value As ChartParameters)
            _Parameters = value
        End Set
    End Property

    Private PointsSets As New ChtByDaysDataPointsSets

    Private Function EvaluateStatus() As Boolean
        ' Cleared so that a repeated evaluation on this instance starts with no sets.
        PointsSets.Clear()
        For Each eTimespan As ChartParameters.EExportStatusTimespan In [System].Enum.GetValues(GetType(ChartParameters.EExportStatusTimespan))
            ' Always2 makes the signal file be written for every timespan, however little time has
            ' passed since the last write.
            Parameters.UpdateSignal(InvokerSignalFile.EAutoProcessSignalStatusId.ExecutingDBQuery, "Fetching machine status: " & eTimespan.ToString, InvokerSignalFile.EUpdateMode.Always2, InvokerSignalFile.EPrefixTypeId.Update)
            Dim oPoints As ChtByDaysDataPointsSet = Nothing
            If Records.BuildExportEventStatus(Feedback, Parameters, eTimespan, oPoints) Then
                PointsSets.Add(eTimespan, oPoints)
            Else
                ' The first failure stops the loop and returns False, skipping the remaining
                ' timespans.
                Return False
            End If
        Next
        Return PointsSets.Count > 0
    End Function
    Private Function SaveStatus() As Boolean
        Return Records.SaveExportEventStatus(Feedback, Parameters, Me.PointsSets)
    End Function


    Private Sub New()
        'disabled
    End Sub
    Private Sub New(ByVal oRecords As MEvDataRecords, ByVal uf As UserFeedback, ByVal cps As ChartParameters)
        Me.Records = oRecords
        Me.Feedback = uf
        Me.Parameters = cps
    End Sub


End Class
