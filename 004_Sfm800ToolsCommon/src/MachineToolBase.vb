''' <summary>
''' Abstract machine base whose Key is "MACH:" followed by Id, e.g. "MACH:7". IdToKey builds the
''' same key from a bare id, without an instance.
''' </summary>
Public MustInherit Class MachineToolBase
    Public MustOverride ReadOnly Property Id As Integer
    Public MustOverride ReadOnly Property Name As String
    Public MustOverride ReadOnly Property IsRemoteRequestCommandEnabled As Boolean

    Public ReadOnly Property Key As String
        Get
            Return IdToKey(Me.Id)
        End Get
    End Property

    Public Shared Function IdToKey(ByVal intId As Integer) As String
        Return "MACH:" & intId
    End Function
End Class
