' Holds shared data objects and creates each one on first access, then returns the same instance
' on every later access. All callers of one SfData therefore share one SfConfiguration and its
' cached settings. ProgramInstances and WorkstationStatus are both built from the Workstations
' property, so they see the same Workstations object. LastRecordedMEvDataRecord chains the
' machine-tool and machine-event lookups to fetch the latest data record for one tool and data
' item.
Option Explicit On
Option Strict On

Public Class SfData
    Private m_Configuration As SfConfiguration = Nothing
    Private m_MachineEventHandler As MEvHandler = Nothing
    Private m_MachineTools As MachineTools = Nothing
    Private m_DncFileHistoryRecords As NcFileHistoryRecords = Nothing
    Private m_SfUsers As SfUsers = Nothing
    Private _Instances As ProgramInstances = Nothing
    Private _WorkstationStatus As WorkstationStatus = Nothing
    ''' <summary>
    ''' Unlike the other fields it has no explicit initializer, but as a reference field it still
    ''' starts as Nothing, which its lazy getter checks.
    ''' </summary>
    Private _Workstations As Workstations

    Public ReadOnly Property Configuration() As SfConfiguration
        Get
            If (m_Configuration Is Nothing) Then
                m_Configuration = New SfConfiguration
            End If
            Return m_Configuration
        End Get
    End Property

    Public ReadOnly Property MachineEventHandler() As MEvHandler
        Get
            If (m_MachineEventHandler Is Nothing) Then
                m_MachineEventHandler = New MEvHandler
            End If
            Return m_MachineEventHandler
        End Get
    End Property

    Public ReadOnly Property MachineTools() As MachineTools
        Get
            If (m_MachineTools Is Nothing) Then
                m_MachineTools = New MachineTools
            End If
            Return m_MachineTools
        End Get
    End Property

    Public ReadOnly Property Instances As ProgramInstances
        Get
            If (_Instances Is Nothing) Then
                ' Reading Workstations here also creates that object if needed, so the first
                ' access to Instances may construct two objects.
                _Instances = ProgramInstances.Create(Workstations)
            End If
            Return _Instances
        End Get
    End Property

    Public ReadOnly Property WorkstationStatus As WorkstationStatus
        Get
            If (_WorkstationStatus Is Nothing) Then
                _WorkstationStatus = WorkstationStatus.Create(Workstations)
            End If
            Return _WorkstationStatus
        End Get
    End Property

    Public ReadOnly Property Workstations As Workstations
        Get
            If (_Workstations Is Nothing) Then
                _Workstations = New Workstations
            End If
            Return _Workstations
        End Get
    End Property

    Public ReadOnly Property SfUsers() As SfUsers
        Get
            If (m_SfUsers Is Nothing) Then
                m_SfUsers = SfUsers.Create
            End If
            Return m_SfUsers
        End Get
    End Property

    Public ReadOnly Property DncFileHistoryRecords() As NcFileHistoryRecords
        Get
            If (m_DncFileHistoryRecords Is Nothing) Then
                m_DncFileHistoryRecords = New NcFileHistoryRecords
            End If
            Return m_DncFileHistoryRecords
        End Get
    End Property

    ''' <summary>
    ''' Resolves both ids against the primary connection string first, then passes the resulting
    ''' objects, not the ids, together with both connection strings to LastRecordedItem.
    ''' </summary>
    Public Function LastRecordedMEvDataRecord(ByVal primaryConnectionString As String, ByVal historyConnectionString As String, ByVal machineToolId As Integer, ByVal dataItemRecordId As Integer) As MEvDataRecord
        Dim objDataItem As MEvDataItem
        Dim MachineTool As MachineTool

        MachineTool = MachineTools.GetMachineTool(primaryConnectionString, machineToolId)
        objDataItem = MachineEventHandler.DataItems.GetDataItem(primaryConnectionString, dataItemRecordId)
        Return MachineEventHandler.DataRecords.LastRecordedItem(primaryConnectionString, historyConnectionString, MachineTool, objDataItem)
    End Function
End Class
