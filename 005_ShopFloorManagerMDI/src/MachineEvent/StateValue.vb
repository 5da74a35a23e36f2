' Represents one item of a state list, built either directly through Create or from a database row
' through LoadFromDataRow, which funnels into Create. Create is the one place where a value is
' validated, and it returns Nothing for incomplete input instead of throwing, so row loaders
' silently drop such rows. The item reports its value type as State.
Option Explicit On

Namespace MachineEvent

Public Class StateValue : Inherits ValueBase
    Private Sub New(ByVal recordId As Integer, _
            ByVal listRecordId As Integer, _
            ByVal sortPosition As Integer, _
            ByVal description As String, _
            ByVal rrcLabel As String, _
            ByVal isDefault As Boolean, _
            ByVal hasData As Boolean, _
            ByVal dataTypeId As ValueDataTypeIdEnum, _
            ByVal dataDescription As String, _
            ByVal isFixed As Boolean)
        MyBase.New(recordId, listRecordId, sortPosition, description, rrcLabel, isDefault, hasData, dataTypeId, dataDescription, isFixed)
    End Sub
    Public Shared Function Create(ByVal recordId As Integer, _
            ByVal listRecordId As Integer, _
            ByVal sortPosition As Integer, _
            ByVal description As String, _
            ByVal rrcLabel As String, _
            ByVal isDefault As Boolean, _
            ByVal hasData As Boolean, _
            ByVal dataTypeId As ValueDataTypeIdEnum, _
            ByVal dataDescription As String, _
            ByVal isFixed As Boolean) As StateValue
        ' Record id, list id and sort position must each be nonzero, and the label must contain a
        ' non-blank character; a label of three spaces trims to length 0 and is rejected. The
        ' description may be empty.
        If recordId = 0 Then Return Nothing
        If listRecordId = 0 Then Return Nothing
        If rrcLabel.Trim.Length = 0 Then Return Nothing
        If sortPosition = 0 Then Return Nothing
        Return New StateValue(recordId, listRecordId, sortPosition, description, rrcLabel, isDefault, hasData, dataTypeId, dataDescription, isFixed)
    End Function
    Public Overloads Shared Function LoadFromDataRow(ByVal dr As System.Data.DataRow, ByVal dcs As System.Data.DataColumnCollection) As StateValue
        If dr Is Nothing Then Return Nothing
        If dcs Is Nothing Then Return Nothing
        Dim dc As System.Data.DataColumn
        Dim resultRecordId As Integer = 0
        Dim resultListRecordId As Integer = 0
        Dim resultSortPosition As Integer = 0
        Dim resultDescription As String = ""
        Dim resultRrcLabel As String = ""
        Dim resultIsDefault As Boolean = False
        Dim resultHasData As Boolean = False
        ' Text is the type used when the row has no DataTypeId column or holds a null there.
        Dim resultDataTypeId As ValueDataTypeIdEnum = ValueDataTypeIdEnum.TextValue
        Dim resultDataDescription As String = ""
        Dim resultIsFixed As Boolean = False
        For Each dc In dcs
            ' Columns are matched to ColumnEnum names by caption without regard to case; the
            ' ValueNumber column supplies the sort position and the HasCycleDuration column
            ' supplies hasData.
            For Each key As ColumnEnum In System.Enum.GetValues(GetType(ColumnEnum))
                If key.ToString.Equals(dc.Caption, StringComparison.InvariantCultureIgnoreCase) Then
                    Dim value As Object = dr(dc)
                    If Not IsDBNull(value) Then
                        Select Case key
                            Case ColumnEnum.RecordId
                                ' A numeric but fractional value is rounded by CInt using banker's
                                ' rounding, so 2.5 becomes 2.
                                If IsNumeric(value) Then resultRecordId = CInt(value)
                            Case ColumnEnum.ListRecordId
                                If IsNumeric(value) Then resultListRecordId = CInt(value)
                            Case ColumnEnum.ValueNumber
                                If IsNumeric(value) Then resultSortPosition = CInt(value)
                            Case ColumnEnum.Description
                                resultDescription = value.ToString
                            Case ColumnEnum.RrcLabel
                                resultRrcLabel = value.ToString
                                'new fields added per user request
                            Case ColumnEnum.IsDefault
                                resultIsDefault = CType(value, Boolean)
                            Case ColumnEnum.HasCycleDuration
                                resultHasData = CType(value, Boolean)
                            Case ColumnEnum.DataTypeId
                                ' The stored integer becomes the enum value directly, and any
                                ' integer passes through to Create as it is.
                                resultDataTypeId = DirectCast(CInt(value), ValueDataTypeIdEnum)
                            Case ColumnEnum.DataDescription
                                resultDataDescription = value.ToString
                            Case ColumnEnum.IsFixed
                                resultIsFixed = CType(value, Boolean)
                        End Select
                    End If
                End If
            Next key
        Next dc
        ' Values not found in the row keep their defaults, so a row lacking a RecordId,
        ' ListRecordId or ValueNumber column yields Nothing from Create.
        Return Create(resultRecordId, resultListRecordId, resultSortPosition, resultDescription, resultRrcLabel, resultIsDefault, resultHasData, resultDataTypeId, resultDataDescription, resultIsFixed)
    End Function
    Public Overrides ReadOnly Property ValueTypeId() As MachineEvent.ValueBase.ValueTypeIdEnum
        Get
            Return MachineEvent.ValueBase.ValueTypeIdEnum.State
        End Get
    End Property
End Class

End Namespace
