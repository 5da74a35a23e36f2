' Abstract keyed item whose subclasses report a data value's type name, description, label,
' whether data is present, and its type identifier.
Imports Sfm800DbStructure

Public MustInherit Class MEvDataValue
    Inherits KeyedItem

    Public MustOverride ReadOnly Property DataValueDataTypeName As String
    Public MustOverride ReadOnly Property DataValueDataDescription As String
    Public MustOverride ReadOnly Property DataValueRRCLabel As String
    Public MustOverride ReadOnly Property DataValueHasData As Boolean
    Public MustOverride ReadOnly Property DataValueDataTypeId As MEvConstants.EMEvValueDataTypeId

End Class
