' Shows the date/time picker for a clicked control. MakeRules builds PickerRules with a label and
' screen position taken from the sender. HandleEditDateTimeClick passes those rules to
' GlobalData.MyData.PickDateTime, and turns missing rules or any exception into a Cancelled
' result.
Imports Sfm800DbRules
Imports Sfm800DbRules.DateTimePickerForm


Public Class PickDateTimeHandler
    ''' <summary>
    ''' Code called if the user clicks the EditDateTime button.
    ''' </summary>
    Public Shared Function HandleEditDateTimeClick(ByVal r As PickerRules) As PickDateTimeResult
        Dim result As PickDateTimeResult = Nothing
        ' The Cancelled result carries the current time as its value.
        If (r Is Nothing) Then
            result = PickDateTimeResult.Create(SpecifyValueResult.StatusCode.Cancelled, DateTime.Now)
        Else
            Try
                result = GlobalData.MyData.PickDateTime(r)
            Catch ex As Exception
                ' Shows the error to the user, then reports Cancelled so callers handle a single
                ' outcome.
                MsgBox(ex.Message)
                result = PickDateTimeResult.Create(SpecifyValueResult.StatusCode.Cancelled, DateTime.Now)
            End Try
        End If
        Return result
    End Function

    Public Shared Function MakeRules(ByVal sender As Object, _
                                     ByVal earliestValue As DateTime, ByVal latestValue As DateTime, _
                                     ByVal initialValue As DateTime _
                                    ) As PickerRules
        Dim paraName As String = ""
        Dim F As System.Windows.FrameworkElement = TryCast(sender, System.Windows.FrameworkElement)
        ' The default anchor is the centre of the primary screen's working area, e.g. Left 0 and
        ' Right 1920 give x 960.
        Dim screenPt As New System.Windows.Point((My.Computer.Screen.WorkingArea.Left + My.Computer.Screen.WorkingArea.Right) / 2, _
                                                (My.Computer.Screen.WorkingArea.Top + My.Computer.Screen.WorkingArea.Bottom) / 2 _
                                               )
        ' For a FrameworkElement sender, the anchor moves to its bottom-right corner in screen
        ' coordinates, and its trimmed tooltip text becomes the label. Otherwise the label stays
        ' empty.
        If (F IsNot Nothing) Then
            screenPt = F.PointToScreen(New System.Windows.Point(F.ActualWidth, F.ActualHeight))
            If (F.ToolTip IsNot Nothing) Then
                paraName = F.ToolTip.ToString().Trim()
            End If
        End If
        Return New PickerRules(paraName, screenPt, earliestValue, latestValue, _
                               initialValue _
                               )
    End Function

End Class
