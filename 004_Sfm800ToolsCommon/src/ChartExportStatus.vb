''' <summary>
''' The Status element of an export or evaluate command file. It says which status row to export
''' (the standard Status row, ActivePrograms, or a Machine or Output row), for which machine and
''' data item, and the time the export refers to. Example:
''' &lt;Status RowTypeId="Standard" StandardRowId="Status" MachineId="3" DataItemKey="ME2DI:1"
''' ReferenceTime="2024-01-08 06:00:00" /&gt;
''' </summary>
Public Class ChartExportStatus

    Private Const m_strcRowTypeIdString As String = "RowTypeId"
    Private Const m_strcStandardRowIdString As String = "StandardRowId"
    Private Const m_strcMachineIdString As String = "MachineId"
    Private Const m_strcReferenceTimeString As String = "ReferenceTime"
    Private Const m_strcDataItemKeyString As String = "DataItemKey"

    Public Enum ERowTypeId
        Undefined
        Standard
    End Enum

    Public Enum EStandardRowId
        Undefined
        Status
        ActivePrograms
        Machine
        Output
    End Enum

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Attribute names are exact, as for the root attributes of the command file. The two ids take
    ''' an enum name (exact case) or number. A missing or bad MachineId gives 0, a missing
    ''' DataItemKey gives "", and a missing or bad ReferenceTime gives the time of reading.
    ''' Returns Nothing only for a Nothing element.
    ''' </summary>
    Public Shared Function FromXmlElement(ByVal e As XElement) As ChartExportStatus
        If e Is Nothing Then
            Return Nothing
        End If
        Dim s As New ChartExportStatus
        s.ReferenceTime = DateTime.Now
        For Each aChild As XAttribute In e.Attributes()
            Dim strLocalName As XName = aChild.Name
            If (strLocalName = m_strcRowTypeIdString) Then
                s.RowTypeId = CType(System.Enum.Parse(GetType(ERowTypeId), aChild.Value), ERowTypeId)
            ElseIf (strLocalName = m_strcStandardRowIdString) Then
                s.StandardRowId = CType(System.Enum.Parse(GetType(EStandardRowId), aChild.Value), EStandardRowId)
            ElseIf (strLocalName = m_strcMachineIdString) Then
                Dim intId As Integer = 0
                If Integer.TryParse(aChild.Value, intId) Then s.MachineId = intId
            ElseIf (strLocalName = m_strcReferenceTimeString) Then
                Dim dtm As DateTime
                If DateTime.TryParse(aChild.Value, dtm) Then s.ReferenceTime = dtm
            ElseIf (strLocalName = m_strcDataItemKeyString) Then
                s.DataItemKey = aChild.Value
            End If
        Next
        Return s
    End Function

    Private _rowTypeId As ERowTypeId = ERowTypeId.Undefined
    Public Property RowTypeId As ERowTypeId
        Get
            Return _rowTypeId
        End Get
        Private Set(value As ERowTypeId)
            _rowTypeId = value
        End Set
    End Property

    Private _standardRowId As EStandardRowId = EStandardRowId.Undefined
    Public Property StandardRowId As EStandardRowId
        Get
            Return _standardRowId
        End Get
        Private Set(value As EStandardRowId)
            _standardRowId = value
        End Set
    End Property

    Private _machineId As Integer = 0
    Public Property MachineId As Integer
        Get
            Return _machineId
        End Get
        Private Set(value As Integer)
            _machineId = value
        End Set
    End Property

    Private _referenceTime As DateTime
    Public Property ReferenceTime As DateTime
        Get
            Return _referenceTime
        End Get
        Private Set(value As DateTime)
            _referenceTime = value
        End Set
    End Property

    Private _dataItemKey As String = ""
    Public Property DataItemKey As String
        Get
            Return _dataItemKey
        End Get
        Private Set(value As String)
            _dataItemKey = value
        End Set
    End Property

End Class
