' Represents one machine-event session list row as both a value list and a member container,
' holding its record id, number, trimmed name and modify/remove flags. Instances are normally
' built by MEvSessionLists.Refresh through the public constructor. MakeUninitialized gives a blank
' one whose Parent falls back to the shared MyData.MachineEventHandler.SessionLists. The
' value-list, keyed-item and container properties forward to RecordId, KeyValue, Name and Number.
' Values lazily creates an MEvSessionValues that loads this list's values by its RecordId.
' Equality is by RecordId, and only between objects of exactly the same runtime type.
Option Explicit On
Option Strict On

Imports System.Data.OleDb
Imports Sfm800ToolsCommon.PendingChange.EChangeId

Public Class MEvSessionList
  Inherits MEvValueList
  Implements IMemberContainer

#Region "Basic Properties"

  ' ------------------------------------------------------------------------------
  ' Basic Properties
  ' ------------------------------------------------------------------------------

#Region "Parent"

  ' Parent - Member Store
  Private m_Parent As MEvSessionLists = Nothing

  Public Property Parent() As MEvSessionLists
    Get
      ' When no parent was passed in, as for an instance made by MakeUninitialized, this lazily
      ' falls back to the handler's shared SessionLists collection; later reads return the cached
      ' reference.
      If m_Parent Is Nothing Then
        m_Parent = MyData.MachineEventHandler.SessionLists
      End If
      Return m_Parent
    End Get

    Private Set(ByVal value As MEvSessionLists)
      m_Parent = value
    End Set
  End Property

#End Region   ' Parent

#Region "RecordId"

  ' RecordId - Member Store
  Private m_intRecordId As Integer = 0

  Public Property RecordId() As Integer
    Get
      Return m_intRecordId
    End Get
    Friend Set(ByVal value As Integer)
      m_intRecordId = value
    End Set
  End Property

#End Region   ' RecordId

#Region "Name"

  ' Name - Member Store
  Private m_strName As String = ""

  Public Property Name() As String
    Get
      Return m_strName
    End Get
    Friend Set(ByVal value As String)
      ' Leading and trailing whitespace is stripped, so a database value "  Setup " is stored as
      ' "Setup"; a Nothing argument would fail on Trim, but the loader always passes at least an
      ' empty string.
      m_strName = value.Trim
    End Set
  End Property

#End Region   ' Name

#Region "Number"

  ' Number - Member Store
  Private m_intNumber As Integer = 0

  Public Property Number() As Integer
    Get
      Return m_intNumber
    End Get
    Private Set(ByVal value As Integer)
      m_intNumber = value
    End Set
  End Property

#End Region   ' Number

#Region "OkToModify"

  ' OkToModify - Member Store
  Private m_blnOkToModify As Boolean = False

  Public Property OkToModify() As Boolean
    Get
      Return m_blnOkToModify
    End Get
    Private Set(ByVal value As Boolean)
      m_blnOkToModify = value
    End Set
  End Property

#End Region   ' OkToModify

#Region "OkToRemove"

  ' OkToRemove - Member Store
  Private m_blnOkToRemove As Boolean = False

  Public Property OkToRemove() As Boolean
    Get
      Return m_blnOkToRemove
    End Get
    Private Set(ByVal value As Boolean)
      m_blnOkToRemove = value
    End Set
  End Property

#End Region   ' OkToRemove

#End Region   ' Basic Properties

#Region "ValueList Overrides"

  ' ------------------------------------------------------------------------------
  ' ValueList Overrides
  ' ------------------------------------------------------------------------------

#Region "ValueListKey"

  ' ValueListKey - Overrides
  Public Overrides ReadOnly Property ValueListKey() As String
    Get
      ' The key comes from the inherited KeyValue, the same source ContainerKey uses, so the two
      ' keys always agree.
      Return KeyValue()
    End Get
  End Property

#End Region   ' ValueListKey

#Region "ValueListName"

  ' ValueListName - Overrides
  Public Overrides ReadOnly Property ValueListName() As String
    Get
      Return Name()
    End Get
  End Property

#End Region   ' ValueListName

#Region "ValueListNumber"

  ' ValueListNumber - Overrides
  Public Overrides ReadOnly Property ValueListNumber() As Integer
    Get
      Return Number()
    End Get
  End Property

#End Region   ' ValueListNumber

#Region "ValueListValues"

  ' ValueListValues - Overrides
  Public Overrides ReadOnly Property ValueListValues() As MEvValueCollection
    Get
      Return Values()
    End Get
  End Property

#End Region   ' ValueListValues

#End Region   ' ValueList Overrides

#Region "KeyedItem Overrides"

  ' ------------------------------------------------------------------------------
  ' KeyedItem Overrides
  ' ------------------------------------------------------------------------------

#Region "KeyedItemId"

  ' KeyedItemId - Overrides
  Public Overrides ReadOnly Property KeyedItemId() As Integer
    Get
      ' Keyed-item id, container id and Equals all use RecordId, so two instances for the same row
      ' can be used interchangeably through these interfaces.
      Return RecordId()
    End Get
  End Property

#End Region   ' KeyedItemId

#Region "KeyedItemType"

  ' KeyedItemType - Overrides
  Public Overrides ReadOnly Property KeyedItemType() As EKeyedItemType
    Get
      Return EKeyedItemType.MEvSessionList
    End Get
  End Property

#End Region   ' KeyedItemType

#End Region   ' KeyedItem Overrides

#Region "IMemberContainer Implementations"

  ' ------------------------------------------------------------------------------
  ' IMemberContainer Implementations
  ' ------------------------------------------------------------------------------

#Region "ContainerId"

  ' ContainerId - Implementation
  Public ReadOnly Property ContainerId() As Integer Implements IMemberContainer.ContainerId
    Get
      Return RecordId()
    End Get
  End Property

#End Region   ' ContainerId

#Region "ContainerKey"

  ' ContainerKey - Implementation
  Public ReadOnly Property ContainerKey() As String Implements IMemberContainer.ContainerKey
    Get
      Return KeyValue()
    End Get
  End Property

#End Region   ' ContainerKey

#Region "ContainerName"

  ' ContainerName - Implementation
  Public ReadOnly Property ContainerName() As String Implements IMemberContainer.ContainerName
    Get
      Return Name()
    End Get
  End Property

#End Region   ' ContainerName

#Region "ContainerTypeName"

  ' ContainerTypeName - Implementation
  Public ReadOnly Property ContainerTypeName() As String Implements IMemberContainer.ContainerTypeName
    Get
      ' Same display text as MEvSessionLists.TypeName; keep the two strings in step if either
      ' changes.
      Return "Machine Event Session List"
    End Get
  End Property

#End Region   ' ContainerTypeName

#End Region   ' IMemberContainer Implementations

#Region "Constructor(s)/Destructor(s)"

  ' ------------------------------------------------------------------------------
  ' Constructor(s)/Destructor(s)
  ' ------------------------------------------------------------------------------

  Private Sub New()
    ' nothing
  End Sub

  ''' <summary>
  ''' MyBase.New runs first, then each argument goes through its setter, so Name is trimmed; passing
  ''' oParent as Nothing leaves Parent to resolve lazily to the shared collection.
  ''' </summary>
  Public Sub New(ByVal oParent As MEvSessionLists, ByVal intRecordId As Integer, ByVal intNumber As Integer, ByVal strName As String, ByVal blnOkToModify As Boolean, ByVal blnOkToRemove As Boolean)
    MyBase.New()

    Me.Parent = oParent
    Me.RecordId = intRecordId
    Me.Number = intNumber
    Me.Name = strName
    Me.OkToModify = blnOkToModify
    Me.OkToRemove = blnOkToRemove
  End Sub

  ''' <summary>
  ''' Uses the private parameterless constructor, leaving RecordId and Number at 0, Name empty and
  ''' both flags False; MEvSessionValues uses such an instance as its parent when none was given, so
  ''' its value query then filters on list record id 0.
  ''' </summary>
  Public Shared Function MakeUninitialized() As MEvSessionList
    Return New MEvSessionList
  End Function

#End Region   ' Constructor(s)/Destructor(s)

#Region "Methods"

  ' ------------------------------------------------------------------------------
  ' Methods
  ' ------------------------------------------------------------------------------

#Region "Equals(Object)"

  ' Equals(Object) - Overrides
  Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean Implements IMemberContainer.Equals
    ' Only an object of exactly this runtime type reaches the typed overload; anything else,
    ' including Nothing, compares unequal.
    If Me.IsValidType(obj) Then
      Return Me.Equals(TryCast(obj, MEvSessionList))
    Else
      Return False
    End If
  End Function

#End Region   ' Equals(Object)

#Region "Equals(MEvSessionList)"

  ' Equals(MEvSessionList)
  Public Overloads Function Equals(ByVal obj As MEvSessionList) As Boolean
    If Me.IsValidType(obj) Then
      ' Name, Number and the flags are ignored: two objects loaded separately for RecordId 5 are
      ' equal even if one was renamed in between.
      Return Me.RecordId.Equals(obj.RecordId)
    Else
      Return False
    End If
  End Function

#End Region   ' Equals(MEvSessionList)

#Region "Equals(IMemberContainer)"

  ' Equals(IMemberContainer) - Implementation
  Public Overloads Function Equals(ByVal obj As IMemberContainer) As Boolean Implements IMemberContainer.Equals
    If Me.IsValidType(obj) Then
      ' Interface callers get the same RecordId comparison as the typed overload, after the same
      ' exact-type check.
      Return Equals(TryCast(obj, MEvSessionList))
    Else
      Return False
    End If
  End Function

#End Region   ' Equals(IMemberContainer)

#Region "IsMemberContainer"

  ' IsMemberContainer - Implementation
  Public Function IsMemberContainer(ByVal obj As Object) As Boolean Implements IMemberContainer.IsMemberContainer
    Return Me.IsValidType(obj)
  End Function

#End Region   ' IsMemberContainer

#Region "IsValidType"

  ' IsValidType
  Public Function IsValidType(ByVal obj As Object) As Boolean
    If obj Is Nothing Then
      Return False
    Else
      ' Runtime types are compared exactly, so an instance of a class derived from MEvSessionList
      ' is not a valid type here, and the reverse also holds.
      Return obj.GetType().Equals(Me.GetType())
    End If
  End Function

#End Region   ' IsValidType

#Region "Values"

  ' Values - Member Store
  Private m_Values As MEvSessionValues = Nothing

  Friend ReadOnly Property Values() As MEvSessionValues
    Get
      ' Created on first access with this list as parent and then reused, so the collection's own
      ' load-once state lasts as long as this object.
      If m_Values Is Nothing Then
        m_Values = New MEvSessionValues(Me)
      End If
      Return m_Values
    End Get
  End Property

#End Region   ' Values

#End Region   ' Methods

End Class
