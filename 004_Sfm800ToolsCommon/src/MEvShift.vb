' Describes a daily work shift as begin and end times of day, and reports its length and caption.
' Instances cannot be changed from outside the class and come only from the two factory functions.
' A shift may wrap past midnight; TotalShiftTime handles this by counting from the begin time
' round to the end time on the next day.
Imports Sfm800DbStructure

Public Class MEvShift
    ''' <summary>
    ''' These fields are written only through the private setters, which only the full constructor
    ''' uses.
    ''' </summary>
    Private _Enabled As Boolean
    Private _BeginTime As System.TimeSpan
    Private _EndTime As System.TimeSpan
    Private _SpansMidnight As Boolean

    ''' <summary>
    ''' The private parameterless constructor leaves Enabled False, so this shift reports a full
    ''' 24-hour day and an empty caption.
    ''' </summary>
    Public Shared Function CreateNoShift() As MEvShift
        Return New MEvShift
    End Function
    Public Shared Function Create(ByVal blnEnabled As Boolean, _
                                             ByVal tsBeginTime As System.TimeSpan, _
                                             ByVal tsEndTime As System.TimeSpan, _
                                             ByVal blnSpansMidnight As Boolean) As MEvShift
        Return New MEvShift(blnEnabled, tsBeginTime, tsEndTime, blnSpansMidnight)
    End Function
    Private Sub New()

    End Sub
    Private Sub New(ByVal blnEnabled As Boolean, _
                             ByVal tsBeginTime As System.TimeSpan, _
                             ByVal tsEndTime As System.TimeSpan, _
                             ByVal blnSpansMidnight As Boolean)
        Enabled = blnEnabled
        BeginTime = tsBeginTime
        EndTime = tsEndTime
        SpansMidnight = blnSpansMidnight
    End Sub
    Public Property Enabled As Boolean
        Get
            Return _Enabled
        End Get
        Private Set(ByVal value As Boolean)
            _Enabled = value
        End Set
    End Property
    Public Property BeginTime As System.TimeSpan
        Get
            Return _BeginTime
        End Get
        Private Set(ByVal value As System.TimeSpan)
            _BeginTime = value
        End Set
    End Property
    Public Property EndTime As System.TimeSpan
        Get
            Return _EndTime
        End Get
        Private Set(ByVal value As System.TimeSpan)
            _EndTime = value
        End Set
    End Property
    Public Property SpansMidnight As Boolean
        Get
            Return _SpansMidnight
        End Get
        Private Set(ByVal value As Boolean)
            _SpansMidnight = value
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty string when disabled; otherwise uses TimeSpan default formatting, e.g.
    ''' "Shift: 22:00:00 to 06:00:00".
    ''' </summary>
    Public Function ToTitleText() As String
        If Enabled Then
            Return String.Format("Shift: {0} to {1}", BeginTime.ToString, EndTime.ToString)
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' A wrapping shift from 22:00 to 06:00 gives 1 day minus 16 h, which is 8 h. A plain shift
    ''' from 08:00 to 16:00 gives 8 h directly. A disabled shift counts the whole 24-hour day.
    ''' </summary>
    Public Function TotalShiftTime() As System.TimeSpan
        If Enabled Then
            If SpansMidnight Then
                Return TimeSpan.FromDays(1.0).Subtract(BeginTime.Subtract(EndTime))
            Else
                Return EndTime.Subtract(BeginTime)
            End If
        Else
            Return System.TimeSpan.FromDays(1.0)
        End If
    End Function
    Public Function IsInShift(ByVal dtmTestTime As System.DateTime) As Boolean
        Return True
    End Function
    Public Function GetNextShift(ByVal dtmTestTime As System.DateTime, _
                                        ByRef dtmStart As System.DateTime, _
                                        ByRef dtmEnd As System.DateTime) As Boolean
        Return False
    End Function
End Class
