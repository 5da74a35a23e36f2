' Turns a click on a bad-parts control into a range-selection dialog and returns the number the
' user picks. MakeRules builds the dialog rules from the clicked element and a history item.
' HandleEditBadPartsClick then runs the edit through GlobalData.MyData and returns the chosen
' value.
Imports System.Windows
Imports Sfm800DbRules
Imports ShopFloorManagerMDI.MachineEvent

Public Class EditBadPartsHandler
    Public Shared Function HandleEditBadPartsClick(
        r As Sfm800DbRules.SelectIntegerFromRangeForm.SelectRules) As Integer
        ' Without rules there is no initial value to fall back on, so 0 is returned.
        If r Is Nothing Then
            Return 0
        End If
        Try
            Dim result As SelectIntegerFromRangeResult
            result = GlobalData.MyData.EditBadParts(r)
            If result IsNot Nothing Then
                Select Case result.Status
                    Case SpecifyValueResult.StatusCode.Success
                        Return result.Value

                End Select
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        ' Every outcome other than Success ends here and keeps the original value. This covers a
        ' missing result, any other status, and an exception after its message is shown.
        Return r.InitialValue
    End Function
    Public Shared Function MakeRules(sender As Object,
                                     item As Sfm800ToolsCommon.MEvHistoryListItem) _
                                       As Sfm800DbRules.SelectIntegerFromRangeForm.SelectRules

        Dim screen As System.Drawing.Rectangle = My.Computer.Screen.WorkingArea
        Dim toolTip As String = ""
        Dim element As FrameworkElement = TryCast(sender, FrameworkElement)
        ' The default location is the centre of the working area. For example, an area of 0–1920
        ' by 0–1040 gives (960, 520).
        Dim location As New Point((screen.Left + screen.Right) / 2,
                                  (screen.Top + screen.Bottom) / 2)
        If Not element Is Nothing Then
            ' For a FrameworkElement sender, the location becomes the element's bottom-right
            ' corner in screen coordinates. Its trimmed tooltip text is passed to the rules.
            location = element.PointToScreen(New Point(element.ActualWidth,
                                                       element.ActualHeight))
            If element.ToolTip IsNot Nothing Then
                toolTip = element.ToolTip.ToString.Trim
            End If
        End If
        With item.DataRecord
            ' The permitted range and the starting value come from the record's parts-per-cycle
            ' and bad-parts-this-cycle fields.
            Return Sfm800DbRules.SelectIntegerFromRangeForm. _
                SelectRules.Create(toolTip, location, .IdObjectPartsPerCycle, _
                                   .BadPartsThisCycle)
        End With
    End Function
End Class
