''' <summary>
''' Arguments of a machine event data item. MEvDataItem creates one on first read of its Arguments
''' property; no member of it is read yet.
''' </summary>
Public Class MEvArguments

    Public Sub New()
        MyBase.New()
    End Sub

End Class
