' Represents one named list of state values and reaches its items through a StateValues collection
' that it creates on first use and keeps for its lifetime. Lookups by id are handed to that
' collection.
Option Explicit On

Namespace MachineEvent

Public Class StateList : Inherits ValueList : Implements Membership.Container
    Private Sub New(ByVal recordId As Integer, ByVal name As String, ByVal number As Integer, ByVal isModifiable As Boolean, ByVal isRemovable As Boolean)
        MyBase.New(recordId, name, number, isModifiable, isRemovable)
    End Sub
    Public ReadOnly Property Values() As StateValues
        Get
            If _values Is Nothing Then
                _values = StateValues.Create(Me)
            End If
            Return _values
        End Get
    End Property
    Private _values As StateValues = Nothing
    Public Overloads Shared Function Create(ByVal recordId As Integer, _
            ByVal name As String, _
            ByVal number As Integer, _
            ByVal okToModify As Boolean, _
            ByVal okToRemove As Boolean) As StateList
        ' A zero record id or an empty name returns Nothing, so callers such as a row loader must
        ' check the result.
        If recordId = 0 OrElse name.Length <= 0 Then Return Nothing
        Return New StateList(recordId, name, number, okToModify, okToRemove)
    End Function
    Public Overrides Function ItemById(ByVal itemId As Integer) As ValueBase
        Return Values.ItemById(itemId)
    End Function
End Class

End Namespace
