' Defines a session value: a ValueBase list entry that also carries a role of Mark, Open or Close.
' LoadFromDataRow reads the base columns named in ColumnEnum, then the SessionRoleId column from
' ExtendedColumnEnum, and passes everything to Create. Create returns Nothing unless the record
' id, list id and sort position are nonzero and the label is not blank.
Namespace MachineEvent
  Public Class SessionValue
    Inherits ValueBase

    ''' <summary>
    ''' The constructor is private so every instance passes Create's checks; the role is set here
    ''' because the base constructor takes no role.
    ''' </summary>
    Private Sub New(
     recordId As Integer,
     listRecordId As Integer,
     sortPosition As Integer,
     description As String,
     role As RoleEnum,
     rrcLabel As String,
     isDefault As Boolean,
     hasData As Boolean,
     dataTypeId As ValueDataTypeIdEnum,
     dataDescription As String,
     isFixed As Boolean
     )
      MyBase.New(recordId, listRecordId, sortPosition, description, rrcLabel, isDefault, hasData, dataTypeId, dataDescription, isFixed)
      Me.Role = role
    End Sub

    Public Shared Function Create(
     recordId As Integer,
     listRecordId As Integer,
     sortPosition As Integer,
     description As String,
     role As RoleEnum,
     rrcLabel As String,
     isDefault As Boolean,
     hasData As Boolean,
     dataTypeId As ValueDataTypeIdEnum,
     dataDescription As String,
     isFixed As Boolean
     ) As SessionValue
      If recordId = 0 Then Return Nothing
      If listRecordId = 0 Then Return Nothing
      ' rrcLabel must not be Nothing, since Trim would fail on it; whitespace-only labels are
      ' rejected the same as empty ones.
      If rrcLabel.Trim.Length = 0 Then Return Nothing
      If sortPosition = 0 Then Return Nothing
      Return New SessionValue(recordId, listRecordId, sortPosition, description, role, rrcLabel, isDefault, hasData, dataTypeId, dataDescription, isFixed)
    End Function

    ''' <summary>
    ''' Mark is the default, matching the role used when a row has no SessionRoleId column or holds
    ''' DBNull there.
    ''' </summary>
    Private _role As RoleEnum = RoleEnum.Mark
    Public Property Role As RoleEnum
      Get
        Return _role
      End Get
      Private Set(value As RoleEnum)
        _role = value
      End Set
    End Property

    Public Enum ExtendedColumnEnum
      SessionRoleId ' integer
    End Enum

    Public Enum RoleEnum
      Mark = 0
      Open = 1
      Close = 2
    End Enum

    ''' <summary>
    ''' Shadows hides the base LoadFromDataRow, so calls made through the SessionValue type get this
    ''' version, which reads roles.
    ''' </summary>
    Public Shared Shadows Function LoadFromDataRow(dr As DataRow, dcs As DataColumnCollection) As SessionValue
      If dr Is Nothing Then Return Nothing
      If dcs Is Nothing Then Return Nothing
      Dim recordId As Integer = 0
      Dim listRecordId As Integer = 0
      Dim sortPosition As Integer = 0
      Dim description As String = ""
      Dim role As RoleEnum = RoleEnum.Mark
      Dim rrcLabel As String = ""
      Dim isDefault As Boolean = False
      Dim hasData As Boolean = False
      Dim dataTypeId As ValueDataTypeIdEnum = ValueDataTypeIdEnum.TextValue
      Dim dataDescription As String = ""
      Dim isFixed As Boolean = False
      For Each dc As DataColumn In dcs
        ' found records that the caption matched a base column, so the extended columns are
        ' checked only for captions the base enum does not know.
        Dim found As Boolean = False
        For Each item As ColumnEnum In [Enum].GetValues(GetType(ColumnEnum))
          If item.ToString.Equals(dc.Caption, StringComparison.InvariantCultureIgnoreCase) Then
            found = True
            Dim o As Object = dr(dc)
            If Not IsDBNull(o) Then
              Select Case item
                Case ColumnEnum.RecordId
                  If IsNumeric(o) Then recordId = CInt(o)
                Case ColumnEnum.ListRecordId
                  If IsNumeric(o) Then listRecordId = CInt(o)
                Case ColumnEnum.ValueNumber
                  If IsNumeric(o) Then sortPosition = CInt(o)
                Case ColumnEnum.Description
                  description = o.ToString
                Case ColumnEnum.RRCLabel
                  rrcLabel = o.ToString
                Case ColumnEnum.IsDefault
                  isDefault = CBool(o)
                Case ColumnEnum.HasData
                  hasData = CBool(o)
                Case ColumnEnum.DataTypeId
                  dataTypeId = CType(o, ValueDataTypeIdEnum)
                Case ColumnEnum.DataDescription
                  dataDescription = o.ToString
                Case ColumnEnum.IsFixed
                  isFixed = CBool(o)
              End Select
            End If
          End If
          ' Once a caption has matched, the remaining base names need not be compared.
          If found Then Exit For
        Next
        If Not found Then
          For Each item As ExtendedColumnEnum In [Enum].GetValues(GetType(ExtendedColumnEnum))
            If item.ToString.Equals(dc.Caption, StringComparison.InvariantCultureIgnoreCase) Then
              Dim o As Object = dr(dc)
              If Not IsDBNull(o) Then
                Select Case item
                  Case ExtendedColumnEnum.SessionRoleId
                    ' A numeric SessionRoleId becomes the role directly; for example 2 gives
                    ' Close, while a non-numeric value keeps Mark.
                    If IsNumeric(o) Then role = CType(o, RoleEnum)
                End Select
              End If
            End If
          Next
        End If
      Next
      ' Create still applies its checks, so a row missing a record id, list id, value number or
      ' label yields Nothing.
      Return Create(recordId, listRecordId, sortPosition, description, role, rrcLabel, isDefault, hasData, dataTypeId, dataDescription, isFixed)
    End Function

    Public Overrides ReadOnly Property ValueTypeId As ValueTypeIdEnum
      Get
        Return ValueTypeIdEnum.Session
      End Get
    End Property

  End Class

End Namespace
