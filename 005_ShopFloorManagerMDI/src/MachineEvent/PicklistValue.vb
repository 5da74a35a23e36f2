' Holds one picklist entry read from the value table: its own record id, the id of the list it
' belongs to, and its text. All three are fixed when the entry is constructed. Picklist.Refresh
' uses IsValid to drop incomplete rows, and ToString returns the text.
Namespace MachineEvent
Public Class PicklistValue
    Private Sub New()
        MyBase.New()
    End Sub

    Public Sub New(recordId As Integer, listRecordId As Integer, value As String)
        MyBase.New()
        Me.RecordId = recordId
        Me.ListRecordId = listRecordId
        Me.Value = value
    End Sub
    ''' <summary>
    ''' Both ids must be positive and the text must not be blank after trimming. For example, (3, 7,
    ''' "Setup") is valid, while (3, 7, "  ") and (0, 7, "Setup") are not.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean
        Get
            If RecordId <= 0 Then Return False
            If ListRecordId <= 0 Then Return False
            If Value.Trim.Length = 0 Then Return False
            Return True
        End Get
    End Property

    Private _recordId As Integer = 0
    Public Property RecordId As Integer
        Get
            Return _recordId
        End Get
        Private Set(value As Integer)
            _recordId = value
        End Set
    End Property
    Private _listRecordId As Integer = 0
    Public Property ListRecordId As Integer
        Get
            Return _listRecordId
        End Get
        Private Set(value As Integer)
            _listRecordId = value
        End Set
    End Property
    Private _value As String = ""
    Public Property Value As String
        Get
            Return _value
        End Get
        Private Set(value As String)
            _value = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        Return Value
    End Function
End Class
End Namespace
