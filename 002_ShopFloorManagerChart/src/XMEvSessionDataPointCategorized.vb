' Builds categorized session data points through a factory that returns Nothing, rather than a
' point, when the record or the category is missing.
Imports Sfm800ToolsCommon

Public Class XMEvSessionDataPointCategorized
    Inherits MEvSessionDataPoint

    ''' <summary>
    ''' Don't create point for gaps
    ''' </summary>
    Private Sub New(r As MEvDataRecord, oShift As MEvShift, c As Cht7DayDataCategory)
        MyBase.New(r, oShift, c)
    End Sub

    ''' <summary>
    ''' A missing shift is not checked here and is passed on to the base constructor.
    ''' </summary>
    Public Shared Function Create(r As MEvDataRecord,
                                   oShift As MEvShift,
                                   c As Cht7DayDataCategory) As XMEvSessionDataPointCategorized
        ' Don't create gaps
        If r Is Nothing Then
            Return Nothing
        End If

        If c Is Nothing Then
            Return Nothing
        End If

        Return New XMEvSessionDataPointCategorized(r, oShift, c)

    End Function

End Class
