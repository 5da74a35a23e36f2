''' <summary>
''' Describes an item by a base record id, a data item number and a name, all read-only.
''' </summary>
Public Interface IMEvDataItem
    ReadOnly Property BaseRecordId As Integer
    ReadOnly Property BaseDataItemNumber As Integer
    ReadOnly Property BaseDataItemName As String
End Interface
