''' <summary>
''' Result of the range dialog, pairing a status with the chosen integer; instances come only from
''' Create because the constructor is private.
''' </summary>
Public Class SelectIntegerFromRangeResult
  Inherits sfm800dbrules.SpecifyValueResult

  Private Sub New(ByVal status As StatusCode, ByVal value As Integer)
    MyBase.New(status)
    Me.Value = value
  End Sub

  Public Property Value As Integer
    Get
      Return _value
    End Get
    Private Set(ByVal value As Integer)
      _value = value
    End Set
  End Property

  Public Shared Shadows Function Create(ByVal status As StatusCode, ByVal value As Integer) As SelectIntegerFromRangeResult
    ' A status number that is not a defined StatusCode value yields Invalid with value 0, and the
    ' given value is discarded.
    If System.Enum.IsDefined(GetType(StatusCode), status) Then
      Return New SelectIntegerFromRangeResult(status, value)
    Else
      Return New SelectIntegerFromRangeResult(StatusCode.Invalid, 0)
    End If
  End Function

  Private _value As Integer = 0

End Class

''' <summary>
''' Base for value-dialog results; it holds a status that defaults to Invalid and can be set only
''' through the protected constructor.
''' </summary>
Public MustInherit Class SpecifyValueResult

  ''' <summary>
  ''' Only two distinct values exist, Invalid as 0 and Valid as 1. Every other name is an alias, so
  ''' Cancelled, Unspecified and ENoChange all compare equal to Invalid.
  ''' </summary>
  Enum StatusCode
    Invalid
    Valid
    Success = Valid
    NewValue = Valid
    Cancelled = Invalid
    Unspecified = Invalid
    ENoChange = Invalid
  End Enum

  Public Property Status As StatusCode
    Get
      Return _status
    End Get
    Private Set(ByVal value As StatusCode)
      _status = value
    End Set
  End Property

  ''' <summary>
  ''' Because it is private, derived classes cannot chain to it and must pass a status.
  ''' </summary>
  Private Sub New()
    ' Do not allow default constructor
  End Sub

  Protected Sub New(ByVal status As StatusCode)
    Me.Status = status
  End Sub

  Private _status As StatusCode = StatusCode.Invalid

End Class
