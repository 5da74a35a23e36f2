' Builds and holds the mark rows of one session history item. Create constructs the collection,
' taking the mark column definitions from the parent session's factory, and loads it at once.
' Refresh can be called again later to rebuild the rows from the marks stored for the session
' record.
Option Explicit On
Option Strict On

Public Class MEvSessionMarkItems

  Protected MyList As New List(Of MEvSessionMarkItem)

#Region "Items"

  Public ReadOnly Property Items() As System.Collections.ObjectModel.ReadOnlyCollection(Of MEvSessionMarkItem)
    Get
      ' The wrapper reads the live list, so a view taken earlier reflects a later Refresh.
      Return Me.MyList.AsReadOnly()
    End Get
  End Property

#End Region   ' Items

#Region "Constructor"

  ' ------------------------------------------------------------------------------
  ' Constructor
  ' ------------------------------------------------------------------------------

  Private Sub New()
    ' nothing
  End Sub

  Private Sub New(ByVal parentSession As MEvSessionHistoryItem)
    Me.ParentSession = parentSession
    ' parentSession must not be Nothing, since its factory is read here.
    Me.ColumnDefinitions = parentSession.ColumnDefinitionsFactory.GetMarkColumnDefinitions()
  End Sub

  ' Create
  Public Shared Function Create(ByVal parentSession As MEvSessionHistoryItem) As MEvSessionMarkItems
    Dim oMarkItems As New MEvSessionMarkItems(parentSession)
    oMarkItems.Refresh()
    Return oMarkItems
  End Function

#End Region   ' Constructor

#Region "Properties"

#Region "ParentSession"

  ' ParentSession
  Private _parentSession As MEvSessionHistoryItem = Nothing

  Public Property ParentSession() As MEvSessionHistoryItem
    Get
      Return _parentSession
    End Get
    Private Set(ByVal value As MEvSessionHistoryItem)
      _parentSession = value
    End Set
  End Property

#End Region   ' ParentSession

#Region "ColumnDefinitions"

  Private _columnDefinitions As MEvSessionHistoryListViewData.ColumnDefinitions = Nothing

  ' ColumnDefinitions 
  Public Property ColumnDefinitions() As MEvSessionHistoryListViewData.ColumnDefinitions
    Get
      Return _columnDefinitions
    End Get
    Private Set(ByVal value As MEvSessionHistoryListViewData.ColumnDefinitions)
      _columnDefinitions = value
    End Set
  End Property

#End Region   ' ColumnDefinitions

#End Region   ' Properties

#Region "Methods"

#Region "Refresh"

  Public Sub Refresh()
    MyList.Clear()

    Try
      ' Marks are fetched for the parent's SessionRecord, which also becomes each item's parent
      ' end record; a Nothing result leaves the collection empty.
      Dim markDataRecords As List(Of MEvDataRecord) = MyData.MachineEventHandler.DataRecords.GetMarks(ParentSession.SessionRecord)
      If markDataRecords Is Nothing Then
        Exit Sub
      End If

      For Each markDataRecord As MEvDataRecord In markDataRecords
        Dim item As MEvSessionMarkItem = MEvSessionMarkItem.Create(ColumnDefinitions, ParentSession.SessionRecord, markDataRecord, ParentSession.StartRecord)
        ' MEvSessionMarkItem.Create returns Nothing when the column definitions or the session
        ' record are missing, and such items are skipped.
        If item IsNot Nothing Then
          MyList.Add(item)
        End If
      Next
    Catch ex As Exception
      ' A failure is shown to the user and swallowed, so the list keeps whatever items were added
      ' before the error.
      MsgBox(ex.Message)
    End Try
  End Sub

#End Region   ' Refresh

#End Region   ' Methods

End Class
