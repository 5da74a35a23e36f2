''' <summary>
''' Guards a CciSfm800DDbAdapter.CUserProfileAdapter so that profile entries organised by section
''' and entry are read and written only when an adapter is present. Each public method checks
''' IsValid first. Without an adapter, saves and deletes do nothing, reads return the caller's
''' default, and the storage description returns fixed text. The adapter is supplied once through
''' the Friend constructor and cannot be replaced from outside, because the BaseProfile setter is
''' private. Typed members map onto differently named adapter calls: Decimal goes to the Currency
''' methods and Integer to the Long methods.
''' </summary>
Public Class UserProfile

  Public Sub ClearSection(ByVal Section As String)
    If IsValid Then
      BaseProfile.ClearSection(Section)
    End If
  End Sub

  Public Sub DeleteEntry(ByVal Section As String, ByVal Entry As String)
    If IsValid Then
      BaseProfile.DeleteEntry(Section, Entry)
    End If
  End Sub

  Public Sub DeleteSection(ByVal Section As String)
    If IsValid Then
      BaseProfile.DeleteSection(Section)
    End If
  End Sub

  Public Sub DeleteSubSection(ByVal Section As String, ByVal SubSection As String)
    If IsValid Then
      BaseProfile.DeleteSubSection(Section, SubSection)
    End If
  End Sub

  ''' <summary>
  ''' DefaultValue is used twice: it is handed to the adapter, and it is returned directly when
  ''' there is no adapter.
  ''' </summary>
  Public Function GetEntryBoolean(ByVal Section As String, ByVal Entry As String, ByVal DefaultValue As Boolean) As Boolean
    If IsValid Then
      Return (BaseProfile.GetEntryBoolean(Section, Entry, DefaultValue))
    End If
    Return DefaultValue
  End Function

  ''' <summary>
  ''' Decimal values go through the adapter's Currency getter, the same family SaveEntryDecimal
  ''' writes with.
  ''' </summary>
  Public Function GetEntryDecimal(ByVal Section As String, ByVal Entry As String, ByVal DefaultValue As Decimal) As Decimal
    If IsValid Then
      Return (BaseProfile.GetEntryCurrency(Section, Entry, DefaultValue))
    End If
    Return DefaultValue
  End Function

  Public Function GetEntryDouble(ByVal Section As String, ByVal Entry As String, ByVal DefaultValue As Double) As Double
    If IsValid Then
      Return (BaseProfile.GetEntryDouble(Section, Entry, DefaultValue))
    End If
    Return DefaultValue
  End Function

  ''' <summary>
  ''' Integer entries use the adapter's Long getter, matching SaveEntryInteger, which writes through
  ''' SaveEntryLong.
  ''' </summary>
  Public Function GetEntryInteger(ByVal Section As String, ByVal Entry As String, ByVal DefaultValue As Integer) As Integer
    If IsValid Then
      Return (BaseProfile.GetEntryLong(Section, Entry, DefaultValue))
    End If
    Return DefaultValue
  End Function

  Public Function GetEntrySessionTimeStampString(ByVal Section As String, ByVal Entry As String, ByVal DefaultValue As String) As String
    If IsValid Then
      Return (BaseProfile.GetEntrySessionTimeStampString(Section, Entry, DefaultValue))
    End If
    Return DefaultValue
  End Function

  ''' <summary>
  ''' Returns readable text even without an adapter, so callers can display it without checking
  ''' IsValid first.
  ''' </summary>
  Public Function GetStorageLocationDescription() As String
    If IsValid Then
      Return (BaseProfile.GetStorageLocationDescription())
    End If
    Return "Invalid user profile"
  End Function

  Public Function GetEntryString(ByVal Section As String, ByVal Entry As String, ByVal DefaultValue As String) As String
    If IsValid Then
      Return (BaseProfile.GetEntryString(Section, Entry, DefaultValue))
    End If
    Return DefaultValue
  End Function

  ''' <summary>
  ''' When the profile is invalid, the value is dropped silently and the caller gets no error or
  ''' return code.
  ''' </summary>
  Public Sub SaveEntryBoolean(ByVal Section As String, ByVal Entry As String, _
                      ByVal Value As Boolean)
    If IsValid Then
      BaseProfile.SaveEntryBoolean(Section, Entry, Value)
    End If
  End Sub

  Public Sub SaveEntryDecimal(ByVal Section As String, ByVal Entry As String, _
                      ByVal Value As Decimal)
    If IsValid Then
      BaseProfile.SaveEntryCurrency(Section, Entry, Value)
    End If
  End Sub

  Public Sub SaveEntryDate(ByVal Section As String, ByVal Entry As String, _
                       ByVal Value As DateTime)
    If IsValid Then
      BaseProfile.SaveEntryDate(Section, Entry, Value)
    End If
  End Sub

  Public Sub SaveEntryDouble(ByVal Section As String, ByVal Entry As String, _
                      ByVal Value As Double)
    If IsValid Then
      BaseProfile.SaveEntryDouble(Section, Entry, Value)
    End If
  End Sub

  Public Sub SaveEntryInteger(ByVal Section As String, ByVal Entry As String, _
                      ByVal Value As Integer)
    If IsValid Then
      BaseProfile.SaveEntryLong(Section, Entry, Value)
    End If
  End Sub

  Public Sub SaveEntryString(ByVal Section As String, ByVal Entry As String, _
                      ByVal Value As String)
    If IsValid Then
      BaseProfile.SaveEntryString(Section, Entry, Value)
    End If
  End Sub

  Private Property BaseProfile() As CciSfm800DDbAdapter.CUserProfileAdapter
    Get
      Return (_baseProfile)
    End Get
    Set(ByVal value As CciSfm800DDbAdapter.CUserProfileAdapter)
      _baseProfile = value
    End Set
  End Property
  ''' <summary>
  ''' Re-evaluated on every access as a Nothing check on the adapter; it is false whenever the
  ''' profile was built with Nothing.
  ''' </summary>
  Public ReadOnly Property IsValid() As Boolean
    Get
      Return (Not BaseProfile Is Nothing)
    End Get
  End Property

  ''' <summary>
  ''' Being private, it blocks construction without an adapter argument from outside the class.
  ''' </summary>
  Private Sub New()

  End Sub
  ''' <summary>
  ''' Only code in the same assembly can create a profile. Passing Nothing is accepted and produces
  ''' a profile whose IsValid is false.
  ''' </summary>
  Friend Sub New(ByVal oProfile As CciSfm800DDbAdapter.CUserProfileAdapter)
    BaseProfile = oProfile
  End Sub
  Private _baseProfile As CciSfm800DDbAdapter.CUserProfileAdapter

End Class
