' Declares an abstract keyed item that exposes a value list's key, number, name and value
' collection. It adds a check that refreshes the values and looks for any value carrying extra
' data.
Imports System


Public MustInherit Class MEvValueList
    Inherits KeyedItem

    Public MustOverride ReadOnly Property ValueListKey() As String
    Public MustOverride ReadOnly Property ValueListNumber() As Integer
    Public MustOverride ReadOnly Property ValueListName() As String
    Public MustOverride ReadOnly Property ValueListValues() As MEvValueCollection

    ' This reports if any values have extra data (it also refreshes the values).
    Public ReadOnly Property ValuesCanHaveExtraData() As Boolean
        Get
            ValueListValues.Refresh()
            For Each dvCrnt As MEvDataValue In ValueListValues
                ' Stops at the first value with data, so an empty collection yields False.
                If dvCrnt.DataValueHasData Then Return True
            Next
            Return False
        End Get
    End Property

End Class
