''' <summary>
''' Represents one queued edit: either a new timestamp for a session start, session end, mark record
''' or next idle start, or a bad-parts count with its nominal seconds. Instances are built only
''' through the two shared factory methods, because both constructors are private. Each instance
''' carries a key made of its change kind and mark record id. PendingChanges stores instances by
''' that key, so a newer change replaces an older one with the same key. Only the fields that belong
''' to the change kind are filled; the others keep their zero defaults.
''' </summary>
Public Class PendingChange
    Private _key As String = ""
    ''' <summary>
    ''' The key is the formatted enum value, a colon, then the record id. Non-mark changes are
    ''' always built with id 0, so every start-time change ends in ":0" and collides with the
    ''' previous one. Mark changes for records 12 and 13 get distinct keys.
    ''' </summary>
    Public Shared Function MakeKey(ByVal changeId As EChangeId, ByVal markRecordId As Integer) As String
        Return String.Format("{0}:{1}", changeId, markRecordId)
    End Function
    Public Property Key() As String
        Get
            Return _key
        End Get
        Private Set(ByVal Value As String)
            _key = Value
        End Set
    End Property

    ''' <summary>
    ''' The Edit names are aliases with the same values as the four time kinds, so they fall into
    ''' the same Case branches in CreateEditedTime and the constructor.
    ''' </summary>
    Public Enum EChangeId
        Undefined
        StartTime
        EndTime
        MarkTime
        NextIdleStart
        BadParts
        EditSessionStartTime = StartTime
        EditSessionEndTime = EndTime
        EditMarkTime = MarkTime
        EditSessionNextStartTime = NextIdleStart
    End Enum
    ''' <summary>
    ''' Returns Nothing for Undefined and BadParts. The mark record id is kept only for MarkTime and
    ''' is replaced by 0 for the other kinds.
    ''' </summary>
    Public Shared Function CreateEditedTime(ByVal changeId As EChangeId, ByVal newTimestamp As Date, ByVal markRecordId As Integer) As PendingChange
        Select Case changeId
            Case EChangeId.StartTime, EChangeId.EndTime
                Return New PendingChange(changeId, newTimestamp, 0, 0, 0)
            Case EChangeId.MarkTime
                Return New PendingChange(changeId, newTimestamp, markRecordId, 0, 0)
            Case EChangeId.NextIdleStart
                Return New PendingChange(changeId, newTimestamp, 0, 0, 0)
            Case Else
                Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' Bad-parts changes carry no timestamp, so Date.MinValue is stored as NewTimestamp.
    ''' </summary>
    Public Shared Function CreateBadPartsThisCycle(ByVal badPartsThisCycle As Integer, ByVal badPartsNominalSeconds As Integer) As PendingChange
        Return New PendingChange(EChangeId.BadParts, Date.MinValue, 0, badPartsThisCycle, badPartsNominalSeconds)
    End Function
    Private Sub New()
        ' Default constructor
    End Sub
    Private Sub New(ByVal newChangeId As EChangeId, ByVal timestamp As Date, ByVal newMarkRecordId As Integer, ByVal newBadPartsThisCycle As Integer, ByVal newBadPartsNominalSeconds As Integer)
        ' Populating constructor
        ChangeId = newChangeId
        NewTimestamp = timestamp
        ' MarkRecordId and the two bad-parts fields are set only for their own kind and stay 0
        ' otherwise.
        Select Case newChangeId
            Case EChangeId.StartTime, EChangeId.EndTime, EChangeId.NextIdleStart
                ' Nop
            Case EChangeId.MarkTime
                MarkRecordId = newMarkRecordId
            Case EChangeId.BadParts
                BadPartsThisCycle = newBadPartsThisCycle
                BadPartsNominalSeconds = newBadPartsNominalSeconds
        End Select
        Key = MakeKey(newChangeId, newMarkRecordId)
    End Sub
    Public Property ChangeId() As EChangeId
        Get
            Return _changeId
        End Get
        Private Set(ByVal Value As EChangeId)
            _changeId = Value
        End Set
    End Property
    Private _changeId As EChangeId = EChangeId.Undefined

    Public Property NewTimestamp() As Date
        Get
            Return _newTimestamp
        End Get
        Private Set(ByVal Value As Date)
            _newTimestamp = Value
        End Set
    End Property
    Private _newTimestamp As Date = Nothing

    Public Property MarkRecordId() As Integer
        Get
            Return _markRecordId
        End Get
        Private Set(ByVal Value As Integer)
            _markRecordId = Value
        End Set
    End Property
    Private _markRecordId As Integer = 0

    Public Property BadPartsThisCycle() As Integer
        Get
            Return _badPartsThisCycle
        End Get
        Private Set(ByVal Value As Integer)
            _badPartsThisCycle = Value
        End Set
    End Property
    Private _badPartsThisCycle As Integer = 0

    Public Property BadPartsNominalSeconds() As Integer
        Get
            Return _badPartsNominalSeconds
        End Get
        Private Set(ByVal Value As Integer)
            _badPartsNominalSeconds = Value
        End Set
    End Property
    Private _badPartsNominalSeconds As Integer = 0
End Class

Public Class PendingChanges
    Private MyDictionary As New Dictionary(Of String, PendingChange)
    Public ReadOnly Property Items() As ObjectModel.ReadOnlyCollection(Of PendingChange)
        Get
            ' Builds a new snapshot list on each call, so a later Add or Clear does not alter a
            ' list already returned.
            Return MyDictionary.Values.ToList.AsReadOnly
        End Get
    End Property
    ''' <summary>
    ''' Removing before adding replaces an existing change with the same key instead of throwing, so
    ''' the latest change for a key wins.
    ''' </summary>
    Public Sub Add(ByVal pc As PendingChange)
        If MyDictionary.ContainsKey(pc.Key) Then
            MyDictionary.Remove(pc.Key)
        End If
        MyDictionary.Add(pc.Key, pc)
    End Sub
    Public Sub Clear()
        MyDictionary.Clear()
    End Sub
    ''' <summary>
    ''' Returns Nothing when no change is stored under the key; build the key with
    ''' PendingChange.MakeKey.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal key As String) As PendingChange
        Get
            Dim pc As PendingChange = Nothing
            Return If(MyDictionary.TryGetValue(key, pc), pc, Nothing)
        End Get
    End Property
End Class
