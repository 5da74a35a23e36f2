''' <summary>
''' A Yes/No flag column of the DncFiles table.
''' </summary>
Public Class YesNo
    Private ReadOnly _value As Boolean

    Public Sub New(ByVal value As Boolean)
        _value = value
    End Sub

    Public ReadOnly Property Value As Boolean
        Get
            Return _value
        End Get
    End Property

    ''' <summary>
    ''' NULL reads as No. Yes/No columns come back as a Boolean or as a number, where any value
    ''' other than 0 (Jet stores Yes as -1) is Yes.
    ''' </summary>
    Public Shared Function FromDbValue(ByVal row As DataRow, ByVal col As DataColumn) As YesNo
        Dim value As Object = row(col)
        If IsDBNull(value) Then
            Return New YesNo(False)
        End If
        Return New YesNo(CBool(value))
    End Function
End Class
