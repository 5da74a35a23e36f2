''' <summary>
''' Checks MachineUtilizationCombined's per-category totals and tooltip text over points added
''' directly to the first two day lists of a seven-day set. The combined view sums each category
''' across the days and divides it by the total charted time. The Collection attribute keeps this
''' test from running in parallel with others that assign the shared Utility.Parameters.
''' </summary>
<Collection("Utility.Parameters")>
Public Class MachineUtilizationCombinedTests

    ' A category's time is the sum of its points over all days; the tooltip gives its share of the
    ' machine's charted time. Padding points count nowhere.
    <Fact>
    Public Sub ToolTip_GivesTheCategoryTimeAndItsShare()
        ' Loads chart parameters into the global that the other tests in this collection also set.
        Utility.Parameters = SessionTestData.LoadChartParameters()
        Dim categories As New Cht7DayDataCategories(Cht7DayDataCategory.EDisplayNoDataRule.NamedCategory)
        categories.AddCategoryOther(0, "Idle", Cht7DayDataCategory.EStandardMissingValueRule.IsStandardValue, Cht7DayDataCategory.EShowAssociatedDataRule.DoesNotShow)
        categories.AddCategoryOther(1, "Run", Cht7DayDataCategory.EStandardMissingValueRule.NotStandardValue, Cht7DayDataCategory.EShowAssociatedDataRule.DoesNotShow)
        Dim day As Date = #1/8/2024#
        Dim dps As Cht7DayDataPointsSet = Cht7DayDataPointsSet.Create(ChtByDaysDataPoint.EDataClass.MachineEvent, Nothing, day, day.AddDays(7),
                                                                      MEvShift.CreateNoShift(), categories, MEvDataPoints.StyleId.SevenDay)
        Dim first As Cht7DayDataPoints = DirectCast(dps.DataPointsSet(0), Cht7DayDataPoints)
        Dim second As Cht7DayDataPoints = DirectCast(dps.DataPointsSet(1), Cht7DayDataPoints)
        first.Add(day, day, day.AddHours(20), TimeSpan.FromHours(20), categories(0), MEvConstants.EMEvUtilizationRoleId.IdleGeneric, Nothing, False, MEvSessionDataPoints.GetInShiftStatusResult.InShift)
        first.Add(day, day.AddHours(20), day.AddHours(24), TimeSpan.FromHours(4), categories(1), MEvConstants.EMEvUtilizationRoleId.Production, Nothing, False, MEvSessionDataPoints.GetInShiftStatusResult.InShift)
        second.Add(day, day.AddHours(24), day.AddHours(26), TimeSpan.FromHours(2), categories(1), MEvConstants.EMEvUtilizationRoleId.Production, Nothing, False, MEvSessionDataPoints.GetInShiftStatusResult.InShift)
        second.AddEmpty()

        Dim mu As MachineUtilizationCombined = MachineUtilizationCombined.Create(Nothing, dps)

        ' Run has 4 h on the first day plus 2 h on the second, giving 6 h. All charted time is 20
        ' + 4 + 2 = 26 h, so Run shows 6/26 and Idle shows 20/26.
        Assert.Equal(TimeSpan.FromHours(6), mu.SeriesTimeSpan(categories(1)))
        Assert.Equal("Run: 06:00:00 (" & (6 / 26).ToString("0.0%") & ")", mu(categories(1)))
        Assert.Equal("Idle: 20:00:00 (" & (20 / 26).ToString("0.0%") & ")", mu(categories(0)))
    End Sub

End Class
