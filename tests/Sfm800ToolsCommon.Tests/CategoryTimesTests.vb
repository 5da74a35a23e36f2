Public Class CategoryTimesTests

    ' The four-argument Init keeps the actual start it is given; a later three-argument Init on the
    ' same value starts at its own begin. An end before the begin gives no time.
    <Fact>
    Public Sub Init_ActualStartComesOnlyFromTheFourArgumentForm()
        Dim t As Cht7DayDataCategory.Times
        t.Init(#1/8/2024 9:50:00 AM#, #1/8/2024 10:05:00 AM#, MEvDataPoints.StyleId.SevenDay, #1/8/2024 9:58:00 AM#)
        Assert.Equal(TimeSpan.FromMinutes(15), t.DisplayedDuration)
        Assert.Equal(#1/8/2024 9:58:00 AM#, t.ActualStartTime)
        Assert.Equal(TimeSpan.FromMinutes(7), t.ActualDuration)

        t.Init(#1/9/2024#, #1/9/2024 1:00:00 AM#, MEvDataPoints.StyleId.SevenDay)
        Assert.Equal(#1/9/2024#, t.ActualStartTime)
        Assert.Equal(TimeSpan.FromHours(1), t.ActualDuration)

        t.Init(#1/9/2024 2:00:00 AM#, #1/9/2024 1:00:00 AM#, MEvDataPoints.StyleId.SevenDay)
        Assert.Equal(TimeSpan.Zero, t.DisplayedDuration)
        Assert.Equal(TimeSpan.Zero, t.ActualDuration)
    End Sub

End Class
