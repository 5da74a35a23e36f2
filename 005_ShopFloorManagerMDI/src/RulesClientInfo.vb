''' <summary>
''' Gives the rules library details about the running application, read from My.Application.Info:
''' assembly name, directory, title, the four assembly version numbers, and the high and low halves
''' of the revision. Each value is captured once by the field initializers when an instance is
''' constructed, so later reads return the same values. The process id is fixed at Real and the
''' start mode at Standalone.
''' </summary>
Public Class RulesClientInfo
  Implements Sfm800DbRules.IRulesClientInfo

  Private _appName As String = My.Application.Info.AssemblyName
  Public ReadOnly Property AppName As String Implements Sfm800DbRules.IRulesClientInfo.AppName
    Get
      Return _appName
    End Get
  End Property

  Private _appPath As String = My.Application.Info.DirectoryPath
  Public ReadOnly Property AppPath As String Implements Sfm800DbRules.IRulesClientInfo.AppPath
    Get
      Return _appPath
    End Get
  End Property

  ''' <summary>
  ''' Build, Major, Minor and Revision come from the assembly version.
  ''' </summary>
  Private _build As Integer = My.Application.Info.Version.Build
  Public ReadOnly Property Build As Integer Implements Sfm800DbRules.IRulesClientInfo.Build
    Get
      Return _build
    End Get
  End Property

  Private _major As Integer = My.Application.Info.Version.Major
  Public ReadOnly Property Major As Integer Implements Sfm800DbRules.IRulesClientInfo.Major
    Get
      Return _major
    End Get
  End Property

  Private _minor As Integer = My.Application.Info.Version.Minor
  Public ReadOnly Property Minor As Integer Implements Sfm800DbRules.IRulesClientInfo.Minor
    Get
      Return _minor
    End Get
  End Property

  Private _revision As Integer = My.Application.Info.Version.Revision
  Public ReadOnly Property Revision As Integer Implements Sfm800DbRules.IRulesClientInfo.Revision
    Get
      Return _revision
    End Get
  End Property

  ''' <summary>
  ''' MajorRevision is the high 16 bits of Revision; for revision 65537 it is 1.
  ''' </summary>
  Private _revisionHigh As Integer = My.Application.Info.Version.MajorRevision
  Public ReadOnly Property RevisionHigh As Integer Implements Sfm800DbRules.IRulesClientInfo.RevisionHigh
    Get
      Return _revisionHigh
    End Get
  End Property

  ''' <summary>
  ''' MinorRevision is the low 16 bits of Revision; for revision 65537 it is also 1.
  ''' </summary>
  Private _revisionLow As Integer = My.Application.Info.Version.MinorRevision
  Public ReadOnly Property RevisionLow As Integer Implements Sfm800DbRules.IRulesClientInfo.RevisionLow
    Get
      Return _revisionLow
    End Get
  End Property

  Private _processId As Sfm800DbRules.IRulesClientInfo.EProcessId = Sfm800DbRules.IRulesClientInfo.EProcessId.Real
  Public ReadOnly Property ProcessId As Sfm800DbRules.IRulesClientInfo.EProcessId Implements Sfm800DbRules.IRulesClientInfo.ProcessId
    Get
      Return _processId
    End Get
  End Property

  ''' <summary>
  ''' Uses the assembly title, which can differ from AppName, the assembly name.
  ''' </summary>
  Private _processName As String = My.Application.Info.Title
  Public ReadOnly Property ProcessName As String Implements Sfm800DbRules.IRulesClientInfo.ProcessName
    Get
      Return _processName
    End Get
  End Property

  ''' <summary>
  ''' Always reports Standalone.
  ''' </summary>
  Public ReadOnly Property StartModeId As Sfm800DbRules.IRulesClientInfo.EAppStartConstants Implements Sfm800DbRules.IRulesClientInfo.StartModeId
    Get
      Return Sfm800DbRules.IRulesClientInfo.EAppStartConstants.Standalone
    End Get
  End Property

End Class
