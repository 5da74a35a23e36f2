' Represents one session list record and creates its SessionValues collection on the first read of
' Values, reusing it afterwards. Item lookups by id are passed to that collection. Instances come
' only from Create, which returns Nothing for a zero record id or an empty name.
Imports ShopFloorManagerMDI.Tools.Extensions
Imports ShopFloorManagerMDI.Membership

Namespace MachineEvent
  Public Class SessionList
    Inherits ValueList
    Implements Container

    Private _values As SessionValues = Nothing

    Private Sub New(recordId As Integer, name As String, number As Integer, isModifiable As Boolean, isRemovable As Boolean)
      MyBase.New(recordId, name, number, isModifiable, isRemovable)
    End Sub

    Public ReadOnly Property Values As SessionValues
      Get
        If _values Is Nothing Then
          _values = SessionValues.Create(Me)
        End If
        Return _values
      End Get
    End Property

    Public Shared Function Create(recordId As Integer, name As String, number As Integer, okToModify As Boolean, okToRemove As Boolean) As SessionList
      ' name must not be Nothing, since reading Length on it would fail.
      If recordId <> 0 AndAlso name.Length > 0 Then
        Return New SessionList(recordId, name, number, okToModify, okToRemove)
      Else
        Return Nothing
      End If
    End Function

    Public Overrides Function ItemById(itemId As Integer) As ValueBase
      ' Each lookup goes through SessionValues.ItemById, which reloads the values from the
      ' database first.
      Return Values.ItemById(itemId)
    End Function

  End Class
End Namespace
