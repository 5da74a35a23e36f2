''' <summary>
''' Read-only description of the running client: its name, path, version parts, process identity and
''' how it was started.
''' </summary>
Public Interface IRulesClientInfo

  ''' <summary>
  ''' Unknown is 0 and MDI takes 1 by auto-increment; Real is an alias equal to MDI.
  ''' </summary>
  Enum EProcessId
    Unknown = 0
    MDI
    Real = MDI
  End Enum

  ''' <summary>
  ''' Standalone is 0 and Automation is 1; the vb-prefixed names alias those same values.
  ''' </summary>
  Enum EAppStartConstants
    Standalone
    Automation
    vbAppUserStart = Standalone
    vbAppAutoStart = Automation
  End Enum

  ReadOnly Property AppName As String
  ReadOnly Property AppPath As String
  ReadOnly Property Major As Integer
  ReadOnly Property Minor As Integer
  ReadOnly Property Build As Integer
  ReadOnly Property Revision As Integer
  ReadOnly Property RevisionHigh As Integer
  ReadOnly Property RevisionLow As Integer
  ReadOnly Property ProcessId As EProcessId
  ReadOnly Property ProcessName As String
  ReadOnly Property StartModeId As EAppStartConstants

End Interface
