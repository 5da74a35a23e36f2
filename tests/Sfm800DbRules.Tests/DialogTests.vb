''' <summary>
''' The dialogs are built and driven in code, never shown: the rules go in through the same private
''' setters their Pick functions use, then the tests change the controls and read the OK button.
''' </summary>
Public Class DialogTests

    Private Shared Sub SetPrivate(ByVal form As Form, ByVal name As String, ByVal value As Object)
        Try
            form.GetType().GetProperty(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(form, value)
        Catch ex As Reflection.TargetInvocationException
            Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
        End Try
    End Sub

    Private Shared Function Control(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return DirectCast(form.Controls(name), T)
    End Function

    ''' <summary>
    ''' The main program's cycle time: whole minutes, at least one, opened at two hours.
    ''' </summary>
    <Theory>
    <InlineData(2, 0, True)>
    <InlineData(3, 0, True)>
    <InlineData(0, 0, False)>
    <InlineData(3, 1, False)>
    Public Sub PickTimeSpanForm_OkOnlyWithinShortestAndLongest(ByVal hours As Integer, ByVal minutes As Integer, ByVal okEnabled As Boolean)
        Using form As New PickTimeSpanForm()
            SetPrivate(form, "Precision", PickTimeSpanForm.PickerRules.ETimeUnits.Minute)
            SetPrivate(form, "Shortest", TimeSpan.FromMinutes(1))
            SetPrivate(form, "Longest", TimeSpan.FromHours(3))
            form.CurrentValue = TimeSpan.FromHours(2)
            Control(Of NumericUpDown)(form, "HoursNumericUpDown").Value = hours
            Control(Of NumericUpDown)(form, "MinutesNumericUpDown").Value = minutes
            Assert.Equal(New TimeSpan(hours, minutes, 0), form.CurrentValue)
            Assert.Equal(okEnabled, Control(Of Button)(form, "cmdOk").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub PickTimeSpanForm_TakesAnInitialValueOverOneHundredDays()
        Using form As New PickTimeSpanForm()
            SetPrivate(form, "Precision", PickTimeSpanForm.PickerRules.ETimeUnits.Hour)
            SetPrivate(form, "Shortest", TimeSpan.FromHours(1))
            SetPrivate(form, "Longest", TimeSpan.MaxValue)
            form.CurrentValue = New TimeSpan(150, 5, 30, 0)
            Assert.Equal(New TimeSpan(150, 5, 0, 0), form.CurrentValue)
            Assert.True(Control(Of Button)(form, "cmdOk").Enabled)
        End Using
    End Sub

    <Theory>
    <InlineData("2024-03-01 08:00", True)>
    <InlineData("2024-03-01 17:00", True)>
    <InlineData("2024-03-01 07:59", False)>
    <InlineData("2024-03-02 12:00", False)>
    Public Sub DateTimePickerForm_OkOnlyFromEarliestToLatest(ByVal value As String, ByVal okEnabled As Boolean)
        Using form As New DateTimePickerForm()
            SetPrivate(form, "EarliestValue", #3/1/2024 8:00:00 AM#)
            SetPrivate(form, "LatestValue", #3/1/2024 5:00:00 PM#)
            SetPrivate(form, "CurrentValue", Date.Parse(value, Globalization.CultureInfo.InvariantCulture))
            Assert.Equal(okEnabled, Control(Of Button)(form, "cmdOk").Enabled)
        End Using
    End Sub

    ''' <summary>
    ''' OK is offered only for a count other than the current one, and the other button then reads
    ''' Cancel; a current count above the maximum can't be shown.
    ''' </summary>
    <Fact>
    Public Sub SelectIntegerFromRangeForm_OkOnlyForAChangedValueInRange()
        Using form As New SelectIntegerFromRangeForm()
            SetPrivate(form, "Rules", SelectIntegerFromRangeForm.SelectRules.Create("Bad parts", New Windows.Point(500, 400), 10, 3))
            Dim okButton As Button = Control(Of Button)(form, "OkButton")
            Assert.False(okButton.Enabled)
            Control(Of NumericUpDown)(form, "ValueNumericUpDown").Value = 5
            Assert.True(okButton.Enabled)
            Assert.Equal("&Cancel", Control(Of Button)(form, "CloseButton").Text)
            Assert.Throws(Of ArgumentOutOfRangeException)(
                Sub() SetPrivate(form, "Rules", SelectIntegerFromRangeForm.SelectRules.Create("Bad parts", New Windows.Point(500, 400), 10, 11)))
        End Using
    End Sub

End Class
