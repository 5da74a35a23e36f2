' Represents one named, numbered list of machine-event state values, keyed by its database record
' id. It serves both as a value list and as a member container. Its state values are created
' lazily on first access to Values and bound to this list, while the parent collection comes from
' the application's machine-event handler when none is held. Equality first requires the exact
' same runtime type and then defers to the base value-list comparison.
Imports Sfm800ToolsCommon.MEvConstants
Public Class MEvStateList
    Inherits MEvValueList
    Implements IMemberContainer
#Region "Local Constants"

#End Region
#Region "Object Creation"
    Private Sub New()

    End Sub
    ''' <summary>
    ''' Values go through the Friend setters, so the same rules apply here as when they are set
    ''' later.
    ''' </summary>
    Friend Sub New(ByRef oParent As MEvStateLists, _
                  ByVal intRecordId As Integer, _
                  ByVal intNumber As Integer, _
                  ByVal strName As String, _
                  ByVal blnOkToModify As Boolean, _
                  ByVal blnOkToRemove As Boolean)
        MyBase.New()
        Me.Parent = oParent
        Me.RecordId = intRecordId
        Me.Number = intNumber
        Me.Name = strName
        Me.OkToModify = blnOkToModify
        Me.OkToRemove = blnOkToRemove
    End Sub
    ''' <summary>
    ''' Yields a list with record id 0, number 0, an empty name and both permission flags False.
    ''' </summary>
    Public Shared Function MakeUninitialized() As MEvStateList
        Return New MEvStateList
    End Function

#End Region
#Region "Keyed Item Implementation"
    ''' <summary>
    ''' The record id serves as both the keyed-item id and the container id, so both identify the
    ''' same database row.
    ''' </summary>
    Public Overrides ReadOnly Property KeyedItemId As Integer
        Get
            Return RecordId
        End Get
    End Property

    Public Overrides ReadOnly Property KeyedItemType As KeyedItem.EKeyedItemType
        Get
            Return KeyedItem.EKeyedItemType.MEvStateList
        End Get
    End Property

#End Region
#Region "IMemberContainer Implementation"

    Public ReadOnly Property ContainerId As Integer Implements IMemberContainer.ContainerId
        Get
            Return RecordId
        End Get
    End Property

    Public ReadOnly Property ContainerKey As String Implements IMemberContainer.ContainerKey
        Get
            Return KeyValue
        End Get
    End Property

    Public ReadOnly Property ContainerName As String Implements IMemberContainer.ContainerName
        Get
            Return Name
        End Get
    End Property

    ''' <summary>
    ''' Fixed display text for this container kind, the same whatever the list's name.
    ''' </summary>
    Public ReadOnly Property ContainerTypeName As String Implements IMemberContainer.ContainerTypeName
        Get
            Return "Machine Event State List"
        End Get
    End Property

    ''' <summary>
    ''' Overload resolution sends the TryCast result to the MEvStateList overload, so all three
    ''' Equals paths end in the same type check and base comparison.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean Implements IMemberContainer.Equals
        If IsValidType(obj) Then
            Return Equals(TryCast(obj, MEvStateList))
        Else
            Return False
        End If
    End Function

    Public Overloads Function Equals(ByVal obj As MEvStateList) As Boolean
        If IsValidType(obj) Then
            Return MyBase.Equals(obj)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Any IMemberContainer of another class is unequal, even if its id matches.
    ''' </summary>
    Public Overloads Function Equals(ByVal obj As IMemberContainer) As Boolean Implements IMemberContainer.Equals
        If IsValidType(obj) Then
            Return Equals(TryCast(obj, MEvStateList))
        Else
            Return False
        End If
    End Function

    Public Function IsMemberContainer(ByVal obj As Object) As Boolean Implements IMemberContainer.IsMemberContainer
        Return IsValidType(obj)
    End Function
#End Region
#Region "Standard Properties"
    Public Property RecordId As Integer
        Get
            Return m_intRecordId
        End Get
        Friend Set(ByVal value As Integer)
            m_intRecordId = value
        End Set
    End Property
    Private m_intRecordId As Integer = 0

    ''' <summary>
    ''' Leading and trailing whitespace is removed on every set.
    ''' </summary>
    Public Property Name As String
        Get
            Return m_strName
        End Get
        Friend Set(ByVal value As String)
            m_strName = value.Trim
        End Set
    End Property
    Private m_strName As String = ""

    Public Property Number As Integer
        Get
            Return m_intNumber
        End Get
        Friend Set(ByVal value As Integer)
            m_intNumber = value
        End Set
    End Property
    Private m_intNumber As Integer = 0
    ''' <summary>
    ''' Requires an exact runtime type match, so both Nothing and subclasses of MEvStateList fail.
    ''' </summary>
    Public Function IsValidType(ByVal obj As Object) As Boolean
        If obj Is Nothing Then Return False
        Return obj.GetType.Equals(Me.GetType)
    End Function
#End Region
#Region "Standard Valued List Properties"
    ''' <summary>
    ''' The key, name, number and values of the value-list view come from the same members as the
    ''' container view.
    ''' </summary>
    Public Overrides ReadOnly Property ValueListKey As String
        Get
            Return KeyValue
        End Get
    End Property
    Public Overrides ReadOnly Property ValueListName As String
        Get
            Return Name
        End Get
    End Property
    Public Overrides ReadOnly Property ValueListNumber As Integer
        Get
            Return Number
        End Get
    End Property
    Public Overrides ReadOnly Property ValueListValues As MEvValueCollection
        Get
            Return Values
        End Get
    End Property
#End Region
#Region "Standard Values Properties"
    ''' <summary>
    ''' Built once on first read, with this list as owner, and then reused, so all callers share one
    ''' collection.
    ''' </summary>
    Friend ReadOnly Property Values As MEvStateValues
        Get
            If m_Values Is Nothing Then
                m_Values = New MEvStateValues(Me)
            End If
            Return m_Values
        End Get
    End Property
    Private m_Values As MEvStateValues = Nothing
#End Region
#Region "Standard Parent Properties"
    ''' <summary>
    ''' When no parent is held, fetches the state-list collection of the global machine-event
    ''' handler and caches it.
    ''' </summary>
    Friend Property Parent As MEvStateLists
        Get
            If m_Parent Is Nothing Then
                m_Parent = modUtility.MyData.MachineEventHandler.StateLists
            End If
            Return m_Parent
        End Get
        Set(ByVal value As MEvStateLists)

        End Set
    End Property
    Private m_Parent As MEvStateLists = Nothing
#End Region
#Region "Standard To Be Implemented"
    ''' <summary>
    ''' The modify and remove permissions are set only at construction and stay False for
    ''' uninitialized lists.
    ''' </summary>
    Public Property OkToModify As Boolean
        Get
            Return m_blnOkToModify
        End Get
        Friend Set(ByVal value As Boolean)
            m_blnOkToModify = value
        End Set
    End Property
    Private m_blnOkToModify As Boolean = False
    Public Property OkToRemove As Boolean
        Get
            Return m_blnOkToRemove
        End Get
        Friend Set(ByVal value As Boolean)
            m_blnOkToRemove = value
        End Set
    End Property
    Private m_blnOkToRemove As Boolean = False
#End Region
End Class
