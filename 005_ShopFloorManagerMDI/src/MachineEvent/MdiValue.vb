' Defines integer codes for the generic, session and state kinds of value.
Namespace MachineEvent
  Public Class MdiValue
    Public Enum ValueTypeIdEnum As Integer
      Generic = 0
      Session = 1
      State = 2
    End Enum
  End Class

End Namespace
