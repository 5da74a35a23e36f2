' Stand-in for the outside COM rules adapter (CciSfm800DDbAdapter), which can't be had here:
' the enums the rules wrapper passes to it or reads from it, with the members it uses.

Public Enum EAppTypeId
    eClient
End Enum

Public Enum EClientProcessId
    eMDI
    eDNC
End Enum

Public Enum EAppStartConstants
    vbAppUserStart
    vbAppAutoStart
End Enum

Public Enum EClientDbConnectionModeId
    ePermanent
    eSingleUse
End Enum

Public Enum EClientTestDbConnectionModeId
    eDisable
    eEnable
End Enum

Public Enum EClientDbLogCallstackModeId
    eOnErrors
    eOnPush
End Enum

Public Enum EDebugAdapterMode
    TRUE_DbRules
End Enum

Public Enum EDbDefinedResult
    REQUEST_IS_SUCCESSFUL
End Enum

Public Enum EInstanceStartMode
    Permanent
End Enum

Public Enum EGetSessionMode
    DNC
End Enum

Public Enum EGetSessionResult
    DNC
End Enum

''' <summary>
''' Passed to IDebugAdapter.NotifyError; no caller reads a member of it.
''' </summary>
Public Enum EErrorWarnMode
    eNone
End Enum

Public Enum EWindowState
    vbNormal
    vbMinimized
    vbMaximized
End Enum

Public Enum EPointerConstants
    vbDefault
    vbArrow
    vbArrowHourGlass
    vbArrowQuestion
    vbCrosshair
    vbHourGlass
    vbIbeam
    vbNoDrop
    vbSizeAll
    vbSizeNortheast
    vbSizeNorth
    vbSizeNorthwest
    vbSizeWest
    vbSizeSE
    vbSizeSW
    vbSizeS
    vbSizeE
    vbUpArrow
End Enum
