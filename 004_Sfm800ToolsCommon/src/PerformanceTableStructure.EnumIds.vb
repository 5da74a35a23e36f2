' Lists the PerformanceData index and primary-key identifiers; their member names become the index
' and key names, and Create builds one of each in value order.
Partial Public Class PerformanceTableStructure
    Private Enum EIndexId
        StartIndex
        StartDateIndex
        StartTimeOfDayIndex
        FinishIndex
        FinishDateIndex
        FinishTimeOfDayIndex
        MachineNameIndex
        NcFileNameIndex
        NcFileVersionIndex
        NcFileNameVersionIndex
        MachineNameNcFileNameVersionIndex
        NcFileNameVersionMachineNameIndex
        IsUserLoggedInIndex
        UserLoginIdIndex
        UserLoginNameIndex
        HasJobNumberIndex
        JobNumberIndex
    End Enum
    Private Enum EKeyId
        PK_PerformanceData
    End Enum
End Class
