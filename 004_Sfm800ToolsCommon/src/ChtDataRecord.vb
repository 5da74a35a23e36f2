''' <summary>
''' Abstract record behind a chart data point: subclasses give it a Key and render it in one of
''' three formats. The nested FormatContext is passed into FormatForDisplay. It tracks which records
''' have already been handled, by Key, and whether an identifier has been shown.
''' </summary>
Public MustInherit Class ChtDataRecord
  Public Enum EFormat As Integer
    CurrentData
    MostRecentData
    Identifier
  End Enum

  Public MustOverride ReadOnly Property Key() As String
  Public Class FormatContext
    Public Enum ContextTypeId As Integer
      Singleton
      ConsolidatedPoint
      Mark
    End Enum
#Region " Property TypeId "
    Private _typeId As ContextTypeId = ContextTypeId.Singleton
    Public Property TypeId() As ContextTypeId
      Get
        Return _typeId
      End Get
      Private Set(ByVal Value As ContextTypeId)
        _typeId = Value
      End Set
    End Property
#End Region
    ''' <summary>
    ''' Maps key to record; the first record added for a key is kept, and later ones with the same
    ''' key are ignored.
    ''' </summary>
    Private myDictionary As New Dictionary(Of String, ChtDataRecord)
    Private Sub New()
    End Sub
    Private Sub New(ByVal contextType As ContextTypeId)
      TypeId = contextType
    End Sub
    Public Shared Function Create(ByVal typeId As ContextTypeId) As ChtDataRecord.FormatContext
      ' An undefined value such as CType(9, ContextTypeId) falls back to Singleton.
      If System.Enum.IsDefined(GetType(ContextTypeId), typeId) Then
        Return New FormatContext(typeId)
      Else
        Return New FormatContext(ContextTypeId.Singleton)
      End If
    End Function
    Public Sub AppendToProcessedList(ByVal dr As ChtDataRecord)
      If Not myDictionary.ContainsKey(dr.Key) Then myDictionary.Add(dr.Key, dr)
      Exit Sub
    End Sub
    Public ReadOnly Property ProcessedCount() As Integer
      Get
        ' Counts distinct keys, not calls to AppendToProcessedList.
        Return myDictionary.Count
      End Get
    End Property
#Region " Property HasDisplayedIdentifier "
    Private _hasDisplayedIdentifier As Boolean = False
    Public Property HasDisplayedIdentifier() As Boolean
      Get
        Return _hasDisplayedIdentifier
      End Get
      Set(ByVal Value As Boolean)
        ' Stores True whatever value is assigned, so once set the flag cannot be cleared.
        _hasDisplayedIdentifier = True
      End Set
    End Property
#End Region

  End Class


  Public MustOverride Function FormatForDisplay( _
    ByVal enmFormat As EFormat, _
    ByVal context As ChtDataRecord.FormatContext _
  ) As String

End Class
