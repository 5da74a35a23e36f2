Partial Public Class Cht7DayDataCategory

    Partial Public Structure Times

        ''' <summary>
        ''' The actual start the last Init left behind. While ActualStartTime still holds it, no
        ''' four-argument Init has stored a new one, so the next Init starts at its own begin time.
        ''' </summary>
        Private _initActualStartTime As Date

        ''' <summary>
        ''' Sets the displayed span from dtmBegin to dtmEnd. The actual start is the one the
        ''' four-argument Init stored just before this call, otherwise dtmBegin, and the actual
        ''' duration runs from it to dtmEnd. Example: a transfer from 09:58 to 10:05 drawn from
        ''' 09:50 gives a displayed duration of 15 minutes and an actual duration of 7 minutes. An
        ''' end at or before the start gives a zero duration, so no point is drawn for it. The style
        ''' does not change the times.
        ''' </summary>
        Public Sub Init(ByVal dtmBegin As Date _
                        , ByVal dtmEnd As Date _
                        , ByVal styleId As MEvDataPoints.StyleId _
                        )
            If Me.ActualStartTime = Me._initActualStartTime Then
                Me.ActualStartTime = dtmBegin
            End If
            Me.DisplayedStartTime = dtmBegin
            Me.EndTime = dtmEnd
            Me.DisplayedDuration = TimeSpan.Zero
            If dtmBegin < dtmEnd Then Me.DisplayedDuration = dtmEnd.Subtract(dtmBegin)
            Me.ActualDuration = TimeSpan.Zero
            If Me.ActualStartTime < dtmEnd Then Me.ActualDuration = dtmEnd.Subtract(Me.ActualStartTime)
            Me._initActualStartTime = Me.ActualStartTime
        End Sub

    End Structure

End Class
