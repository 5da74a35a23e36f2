' Base for an editable history list row that holds a displayed event record plus a start record
' and gathers edits in a PendingChanges collection, which subclasses fill through
' UpdatePendingChange. GetUpdatedValues wraps the pending items in an UpdatedValues object. Its
' lookups let callers ask whether a given kind of change exists and read its new timestamp or
' bad-parts figures. Subclasses raise property change notification through OnPropertyChanged.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Public MustInherit Class MEvHistoryListItem
    Implements INotifyPropertyChanged

#Region "Private Data"

    ''' <summary>
    ''' Shared with subclasses; HasPendingChanges and GetUpdatedValues both read its Items, so edits
    ''' recorded here show up in both.
    ''' </summary>
    Protected MyPendingChanges As New PendingChanges()

    ' Used by the list box to display the last completed record
    Private _DataRecord As MEvDataRecord = Nothing

    ' Used by the Insert Record form to combine the two records to ensure that all of the fields are populated
    Private _StartRecord As MEvDataRecord = Nothing

#End Region

#Region "Construction/Destruction"

    Private Sub New()
        ' Default for object property initialization.
    End Sub

    Protected Sub New(ByVal dataRecord As MEvDataRecord, ByVal startRecord As MEvDataRecord)
        Me.DataRecord = dataRecord
        Me.StartRecord = startRecord
    End Sub

    Public MustOverride ReadOnly Property RecordId() As Integer

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Returns Nothing if Items is Nothing, because UpdatedValues.Create refuses a null collection,
    ''' so callers must check before use.
    ''' </summary>
    Public Function GetUpdatedValues() As UpdatedValues
        Return UpdatedValues.Create(MyPendingChanges.Items)
    End Function

    Public MustOverride Sub UpdatePendingChange(ByVal pc As PendingChange)

#End Region

#Region "Public Properties"

    Public Property DataRecord() As MEvDataRecord
        Get
            Return _DataRecord
        End Get
        Protected Set(ByVal Value As MEvDataRecord)
            _DataRecord = Value
        End Set
    End Property

    Public Property StartRecord() As MEvDataRecord
        Get
            Return _StartRecord
        End Get
        Protected Set(ByVal Value As MEvDataRecord)
            _StartRecord = Value
        End Set
    End Property

    ''' <summary>
    ''' A string rather than a Boolean: "X" when at least one change is pending and an empty string
    ''' otherwise.
    ''' </summary>
    Public ReadOnly Property HasPendingChanges() As String
        Get
            If MyPendingChanges.Items.Count > 0 Then
                Return "X"
            Else
                Return ""
            End If
        End Get
    End Property

#End Region

#Region "INotifyPropertyChanged Members"

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' VB only lets the declaring class raise an event, so this is how subclasses raise
    ''' PropertyChanged with a given property name.
    ''' </summary>
    Protected Sub OnPropertyChanged(ByVal name As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(name))
    End Sub

#End Region

    ''' <summary>
    ''' Read-only view over the pending changes with lookups by change kind; each lookup scans in
    ''' order and stops at the first match.
    ''' </summary>
    Public Class UpdatedValues

#Region "Private Data"

        Private _pendingChanges As ReadOnlyCollection(Of PendingChange) = Nothing

#End Region

#Region "Construction/Destruction"

        Private Sub New()
            MyBase.New()
            ' Default for object property initialization.
        End Sub

        Private Sub New(ByVal pcs As ReadOnlyCollection(Of PendingChange))
            MyBase.New()
            Me.PendingChanges = pcs
        End Sub

#End Region

#Region "Public Properties"

        Public Property PendingChanges() As ReadOnlyCollection(Of PendingChange)
            Get
                Return _pendingChanges
            End Get
            Private Set(ByVal Value As ReadOnlyCollection(Of PendingChange))
                _pendingChanges = Value
            End Set
        End Property

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' A null collection gives Nothing rather than an empty wrapper, so every member below can
        ''' assume PendingChanges is set.
        ''' </summary>
        Public Shared Function Create(ByVal pcs As ReadOnlyCollection(Of PendingChange)) As UpdatedValues
            If pcs Is Nothing Then Return Nothing
            Return New UpdatedValues(pcs)
        End Function

        Public Function HasChange(ByVal changeId As PendingChange.EChangeId) As Boolean
            For Each pc As PendingChange In Me.PendingChanges
                If pc.ChangeId = changeId Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' On no match the ByRef argument is left as the caller passed it and False is returned;
        ''' with two changes of the same kind, only the first one's timestamp is seen.
        ''' </summary>
        Public Function GetNewTimestamp(ByVal changeId As PendingChange.EChangeId, ByRef newTimestamp As DateTime) As Boolean
            For Each pc As PendingChange In Me.PendingChanges
                If pc.ChangeId = changeId Then
                    newTimestamp = pc.NewTimestamp
                    Return True
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Both bad-parts getters look for the BadParts change, so one BadParts entry supplies both
        ''' the per-cycle count and the nominal seconds.
        ''' </summary>
        Public Function GetNewBadPartsThisCycle(ByRef newBadPartsThisCycle As Integer) As Boolean
            For Each pc As PendingChange In Me.PendingChanges
                If pc.ChangeId = PendingChange.EChangeId.BadParts Then
                    newBadPartsThisCycle = pc.BadPartsThisCycle
                    Return True
                End If
            Next
            Return False
        End Function

        Public Function GetNewBadPartsNominalSeconds(ByRef newBadPartsNominalSeconds As Integer) As Boolean
            For Each pc As PendingChange In Me.PendingChanges
                If pc.ChangeId = PendingChange.EChangeId.BadParts Then
                    newBadPartsNominalSeconds = pc.BadPartsNominalSeconds
                    Return True
                End If
            Next
            Return False
        End Function

        Public Function HasChanges() As Boolean
            Return Me.PendingChanges.Count > 0
        End Function

#End Region

    End Class

End Class
