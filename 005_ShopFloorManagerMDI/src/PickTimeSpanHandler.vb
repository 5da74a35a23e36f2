''' <summary>
''' Prepares and opens the time span picker. MakeRules takes the bottom-right corner of the clicked
''' WPF element in screen coordinates, or the centre of the screen working area when sender is not a
''' FrameworkElement, and the element's trimmed tooltip text. It passes these, with the precision
''' and limits, to the PickerRules constructor, which takes the current value last.
''' HandlePickTimeSpanClick passes the rules to GlobalData.MyData.PickTimeSpan. For Nothing rules,
''' or when that call throws (after the message is shown), it returns ENoChange with a zero
''' TimeSpan.
''' </summary>
Public Class PickTimeSpanHandler

    Public Shared Function HandlePickTimeSpanClick(r As Sfm800DbRules.PickTimeSpanForm.PickerRules) As Sfm800DbRules.PickTimeSpanResult
        If r Is Nothing Then
            Return Sfm800DbRules.PickTimeSpanResult.Create(Sfm800DbRules.SpecifyValueResult.StatusCode.ENoChange, New TimeSpan(0))
        End If

        Try
            Return GlobalData.MyData.PickTimeSpan(r)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Return Sfm800DbRules.PickTimeSpanResult.Create(Sfm800DbRules.SpecifyValueResult.StatusCode.ENoChange, New TimeSpan(0))
    End Function
    Public Shared Function MakeRules(sender As Object, precision As Sfm800DbRules.PickTimeSpanForm.PickerRules.ETimeUnits, currentValue As System.TimeSpan, minimumValue As System.TimeSpan, maximumValue As System.TimeSpan) As Sfm800DbRules.PickTimeSpanForm.PickerRules
        Dim pTTText As String = ""
        Dim btn As System.Windows.FrameworkElement = TryCast(sender, System.Windows.FrameworkElement)
        Dim screenBounds As Drawing.Rectangle = My.Computer.Screen.WorkingArea
        Dim screenCenter As System.Windows.Point = New System.Windows.Point((screenBounds.Left + screenBounds.Right) / 2, (screenBounds.Top + screenBounds.Bottom) / 2)
        If btn IsNot Nothing Then
            screenCenter = btn.PointToScreen(New System.Windows.Point(btn.ActualWidth, btn.ActualHeight))
            If btn.ToolTip IsNot Nothing Then pTTText = btn.ToolTip.ToString.Trim
        End If
        Return New Sfm800DbRules.PickTimeSpanForm.PickerRules(pTTText, screenCenter, precision, minimumValue, maximumValue, currentValue)
    End Function
End Class
