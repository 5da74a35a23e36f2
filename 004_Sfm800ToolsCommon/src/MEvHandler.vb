''' <summary>
''' Entry point to the event collections. Each collection is created on first access and the same
''' instance is returned for the rest of the handler's life.
''' </summary>
Public Class MEvHandler

#Region "Private Data"

    ''' <summary>
    ''' Every field starts as Nothing and is set only inside its matching property getter, so code
    ''' in this class should read the properties rather than the fields to avoid getting Nothing.
    ''' </summary>
    Private m_DataRecords As MEvDataRecords = Nothing
    Private m_DataItems As MEvDataItems = Nothing
    Private m_SessionListDataItem As Membership = Nothing
    Private m_StateListDataItem As Membership = Nothing
    Private m_SessionLists As MEvSessionLists = Nothing
    Private m_StateLists As MEvStateLists = Nothing
    Private m_StatusRows As MEvStatusRows = Nothing

#End Region

#Region "Construction/Destruction"

    ''' <summary>
    ''' Nothing is created here; each collection is built on its first property read, so a handler
    ''' whose properties are never read allocates none of them.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "Public Properties"

    Public ReadOnly Property DataRecords() As MEvDataRecords
        Get
            If m_DataRecords Is Nothing Then
                m_DataRecords = New MEvDataRecords
            End If
            Return m_DataRecords
        End Get
    End Property

    ''' <summary>
    ''' Passes Nothing as the final argument to the DataRecords method.
    ''' </summary>
    Public Function GetMachineUtilizationDataCombined(ByVal uf As UserFeedback, ByVal cps As ChartParameters, ByVal oFilter As ChartFilter, ByVal dtmUpdateTime As Date, ByVal oShift As MEvShift) As List(Of MachineUtilizationCombined)
        ' Reading DataRecords here creates the record collection on the first call, so neither
        ' wrapper needs any setup beforehand.
        Return DataRecords.GetMachineUtilizationDataCombined(uf, cps, oFilter, dtmUpdateTime, oShift, Nothing)
    End Function

    Public Function GetMachineUtilizationDataSingle(ByVal oFilter As ChartFilter, ByVal dtmUpdateTime As Date) As List(Of MachineUtilization)
        ' Passes both arguments through unchanged and returns the DataRecords result as is.
        Return DataRecords.GetMachineUtilizationDataSingle(oFilter, dtmUpdateTime)
    End Function

    Public ReadOnly Property DataItems() As MEvDataItems
        Get
            If m_DataItems Is Nothing Then
                m_DataItems = New MEvDataItems()
            End If
            Return m_DataItems
        End Get
    End Property

    ''' <summary>
    ''' Friend scope limits the membership and list properties below to code in the same assembly,
    ''' while DataRecords and DataItems are public.
    ''' </summary>
    Friend ReadOnly Property SessionListDataItem() As Membership
        Get
            If m_SessionListDataItem Is Nothing Then
                ' Created once on first access and reused, so callers share one membership
                ' instance.
                m_SessionListDataItem = Membership.Create(Membership.EMembershipType.MEvSessionListsToDataItems, 0)
            End If
            Return m_SessionListDataItem
        End Get
    End Property

    Friend ReadOnly Property StateListDataItem() As Membership
        Get
            If m_StateListDataItem Is Nothing Then
                ' Follows the same create-once pattern as SessionListDataItem, with the state-list
                ' membership type and the same 0 argument. The two memberships are separate
                ' instances.
                m_StateListDataItem = Membership.Create(Membership.EMembershipType.MEvStateListsToDataItems, 0)
            End If
            Return m_StateListDataItem
        End Get
    End Property

    Friend ReadOnly Property SessionLists() As MEvSessionLists
        Get
            If m_SessionLists Is Nothing Then
                ' The session lists, state lists and status rows are each created independently,
                ' so reading one never creates the others.
                m_SessionLists = New MEvSessionLists()
            End If
            Return m_SessionLists
        End Get
    End Property

    Friend ReadOnly Property StateLists() As MEvStateLists
        Get
            If m_StateLists Is Nothing Then
                m_StateLists = New MEvStateLists()
            End If
            Return m_StateLists
        End Get
    End Property

    Friend ReadOnly Property StatusRows() As MEvStatusRows
        Get
            If m_StatusRows Is Nothing Then
                m_StatusRows = New MEvStatusRows()
            End If
            Return m_StatusRows
        End Get
    End Property

#End Region

End Class
