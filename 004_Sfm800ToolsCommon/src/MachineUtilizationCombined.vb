''' <summary>
''' Holds one machine's time per chart category, totalled over a seven-day points set, together
''' with the tooltip for each category. It is the per-category form of MachineUtilization.
''' </summary>
Public Class MachineUtilizationCombined

    Private m_MachineTool As MachineTool = Nothing
    Private m_DataPointsSet As Cht7DayDataPointsSet = Nothing
    Private m_Categories As Cht7DayDataCategories = Nothing
    Private m_dicSeriesTimeSpan As New Dictionary(Of Integer, TimeSpan)
    Private m_tsTotalTime As TimeSpan = TimeSpan.Zero

    Private m_dblXValue As Double

    Private Sub New(ByVal mt As MachineTool, ByVal dps As Cht7DayDataPointsSet)
        m_MachineTool = mt
        m_DataPointsSet = dps
        If dps Is Nothing Then
            m_Categories = New Cht7DayDataCategories(Cht7DayDataCategory.EDisplayNoDataRule.NamedCategory)
        Else
            m_Categories = dps.Categories
            ' Each point's displayed duration is added to its category, keyed by category number.
            ' Padding points carry the empty category (number -1) and a zero duration, so they
            ' count nowhere.
            For Each points As ChtByDaysDataPoints In dps.DataPointsSet
                If points Is Nothing Then Continue For
                For Each p As ChtByDaysDataPoint In points.Points
                    If p.Category Is Nothing OrElse p.Category.Number < 0 Then Continue For
                    Dim ts As TimeSpan = TimeSpan.Zero
                    m_dicSeriesTimeSpan.TryGetValue(p.Category.Number, ts)
                    m_dicSeriesTimeSpan(p.Category.Number) = ts.Add(p.DisplayedDuration)
                    m_tsTotalTime = m_tsTotalTime.Add(p.DisplayedDuration)
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' A Nothing points set gives an object with no categories and no data.
    ''' </summary>
    Public Shared Function Create(ByVal mt As MachineTool, ByVal dps As Cht7DayDataPointsSet) As MachineUtilizationCombined
        Return New MachineUtilizationCombined(mt, dps)
    End Function

    Public ReadOnly Property MachineTool() As MachineTool
        Get
            Return m_MachineTool
        End Get
    End Property

    ''' <summary>
    ''' Nothing when no points set was built for the machine.
    ''' </summary>
    Public ReadOnly Property UtilizationCombinedDataPointsSet() As Cht7DayDataPointsSet
        Get
            Return m_DataPointsSet
        End Get
    End Property

    Public ReadOnly Property Categories() As Cht7DayDataCategories
        Get
            Return m_Categories
        End Get
    End Property

    Public Property XValue() As Double
        Get
            Return m_dblXValue
        End Get
        Set(ByVal value As Double)
            m_dblXValue = value
        End Set
    End Property

    ''' <summary>
    ''' Total displayed time of the category's points, matched by category number. A category with
    ''' no points, or Nothing, gives zero.
    ''' </summary>
    Public ReadOnly Property SeriesTimeSpan(ByVal c As Cht7DayDataCategory) As TimeSpan
        Get
            Dim ts As TimeSpan = TimeSpan.Zero
            If c IsNot Nothing Then m_dicSeriesTimeSpan.TryGetValue(c.Number, ts)
            Return ts
        End Get
    End Property

    ''' <summary>
    ''' This is the Default property, so item(category) returns the tooltip text: the category
    ''' name, its time and its share of the machine's total time. Example: 6 hours of "Run" out of
    ''' 24 gives "Run: 06:00:00 (25.0%)". With no time at all the share is 0.0%.
    ''' </summary>
    Default Public ReadOnly Property [ToolTip](ByVal c As Cht7DayDataCategory) As String
        Get
            If c Is Nothing Then Return TimeSpan.Zero.ToString
            Dim ts As TimeSpan = SeriesTimeSpan(c)
            Dim dblShare As Double = 0.0#
            If m_tsTotalTime.TotalSeconds > 0 Then dblShare = ts.TotalSeconds / m_tsTotalTime.TotalSeconds
            Return String.Format("{0}: {1} ({2})", c.Name, ts.ToString, dblShare.ToString("0.0%"))
        End Get
    End Property

End Class
