''' <summary>
''' Ids of the machine-event tables (MachEv2, ME2DataItem, ME2SessionValue, ...). The numbers are
''' those stored in the database columns; where part 005 reads the same column with its own enum
''' (DataItem.DataItemTypeIdEnum, ItemDataTypeIdEnum, UtilizationRoleIdEnum, MdiValue.ValueTypeIdEnum,
''' SessionValue.RoleEnum) the numbers are the same. Names that mean the same thing are aliases of
''' one value.
''' </summary>
Public Module MEvConstants

    Public Enum EMEvValueTypeId
        Generic = 0
        Session = 1
        SessionList = Session
        SessionData = Session
        State = 2
        StateList = State
        OpStateChange = State
        JSON = 3
    End Enum

    Public Enum EMEvDataItemTypeId
        Singleton = 0
        Collection = 1
    End Enum

    Public Enum EMEvItemDataTypeId
        Text = 0
        [Integer] = 1
        EnumInteger = [Integer]
        Float = 2
        EnumSingle = Float
    End Enum

    Public Enum EMEvValueDataTypeId
        Text = 0
        Int = 1
        EnumInteger = Int
        Float = 2
        EnumSingle = Float
    End Enum

    ''' <summary>
    ''' 0 to 5 are the roles part 005 stores (DataItem.UtilizationRoleIdEnum); the rest are the
    ''' idle and overrun roles of the charts. Each role has one name, because the names are shown
    ''' (UtilizationRoleName, OEE columns).
    ''' </summary>
    Public Enum EMEvUtilizationRoleId
        Information = 0
        Production = 1
        InterruptedProduction = 2
        PlannedDowntime = 3
        NotScheduledForWork = 4
        Quality = 5
        Overrun = 6
        IdleLongStop = 7
        IdleSmallStop = 8
        IdleGeneric = 9
    End Enum

    ''' <summary>
    ''' Role of a MachEv2 record. Session records open, mark or close a session; a State record
    ''' starts a state and a Current record ends it (it finds its start through StartSerialNumber).
    ''' </summary>
    Public Enum EMEvValueRoleId
        Unknown = 0
        SessionOpen = 1
        SessionStart = SessionOpen
        ioOpenSession = SessionOpen
        Start = SessionOpen
        StartOnly = SessionOpen
        SessionClose = 2
        ioCloseSession = SessionClose
        Mark = 3
        SessionMark = Mark
        MarkSession = Mark
        State = 4
        ValueEntry = State
        StateComplete = State
        Current = 5
        StateEnd = Current
        CycleCount = 6
        GenericEntry = 7
    End Enum

    ''' <summary>
    ''' The session roles as a data item role; compared with the ValueRoleId column.
    ''' </summary>
    Public Enum EMEvDataItemRoleId
        SessionStart = EMEvValueRoleId.SessionOpen
        SessionEnd = EMEvValueRoleId.SessionClose
    End Enum

    ''' <summary>
    ''' Column SessionRoleId of ME2SessionValue.
    ''' </summary>
    Public Enum EMEvSessionRoleId
        Mark = 0
        Open = 1
        Close = 2
    End Enum

    Public Enum EMEvDataStatusId
        NotRequired = 0
        Missing = 1
        Absent = Missing
        IsOK = 2
        Valid = IsOK
        Present = IsOK
    End Enum

    Public Enum EMEvIdentifierObjectTypeId
        None = 0
        DncFile = 1
        NCFileId = DncFile
        UserId = 2
        UserCCI = UserId
        UtilizationRole = DncFile
    End Enum

    Public Enum EMEvIdentifierObjectModeId
        Id = 0
    End Enum

    Public Enum EMEvIdentifierStatusId
        NotValidatable = 0
        Valid = 1
    End Enum

    Public Enum EMEvEditStatusId
        Current = 0
        Replaced = 1
    End Enum

    Public Enum EMEvValueStatusId
        Normal = 0
        AlarmStartGroup0 = 1
        AlarmStartGroup1 = 2
    End Enum

    Public Enum EMEvDateTimeStampSourceId
        Undefined = 0
    End Enum

    Public Function DataItemTypeName(id As EMEvDataItemTypeId) As String
        Select Case id
            Case EMEvDataItemTypeId.Singleton : Return "Singleton"
            Case EMEvDataItemTypeId.Collection : Return "Collection"
            Case Else : Return String.Format("Undefined Type {0}", CInt(id))
        End Select
    End Function

    Public Function ValueTypeName(id As EMEvValueTypeId) As String
        Select Case id
            Case EMEvValueTypeId.Generic : Return "Generic"
            Case EMEvValueTypeId.Session : Return "Session"
            Case EMEvValueTypeId.State : Return "State"
            Case EMEvValueTypeId.JSON : Return "JSON"
            Case Else : Return String.Format("Undefined Type {0}", CInt(id))
        End Select
    End Function

    Public Function ValueDataTypeName(id As EMEvValueDataTypeId) As String
        Select Case id
            Case EMEvValueDataTypeId.Text : Return "Text"
            Case EMEvValueDataTypeId.Int : Return "Integer"
            Case EMEvValueDataTypeId.Float : Return "Float"
            Case Else : Return String.Format("Undefined Type {0}", CInt(id))
        End Select
    End Function

End Module
