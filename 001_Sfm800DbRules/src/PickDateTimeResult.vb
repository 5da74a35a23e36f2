''' <summary>
''' Pairs a status with a Date value that can be set only through construction. Create replaces a
''' status outside StatusCode with StatusCode.Invalid and a date of Nothing, which for Date is
''' Date.MinValue.
''' </summary>
Public Class PickDateTimeResult
    Inherits SpecifyValueResult

    Private _value As Date = Date.MinValue

    Private Sub New(ByVal status As StatusCode, ByVal dteValue As Date)
        MyBase.New(status)
        Me.Value = dteValue
    End Sub

    Public Shared Function Create(ByVal status As StatusCode, ByVal value As Date) As PickDateTimeResult
        If [Enum].IsDefined(GetType(StatusCode), status) Then
            Return New PickDateTimeResult(status, value)
        Else
            Return New PickDateTimeResult(StatusCode.Invalid, Nothing)
        End If
    End Function

    Public Property Value() As Date
        Get
            Return _value
        End Get
        Private Set(ByVal AssignedValue As Date)
            _value = AssignedValue
        End Set
    End Property

End Class
