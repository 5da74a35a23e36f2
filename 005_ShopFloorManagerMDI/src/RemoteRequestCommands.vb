' Keeps the remote request commands of one machine tool, both as a list and in a dictionary keyed
' by command id. Refresh first builds a default command for each CommandIdEnum member. It then
' reads the machine's rows from RemoteRequestCommandDetails and lets each matching command update
' its customizable properties. Reloads run at most once per 300 seconds and only when the machine
' tool has remote request commands enabled. The shared RemoteRequestCommandCommon object is
' created on first use and refreshed before the defaults are built.
Imports System.Windows
Imports Sfm800DbStructure.DbConfiguration
Imports ShopFloorManagerMDI.Tools.Extensions

Public Class RemoteRequestCommands
  Inherits List(Of RemoteRequestCommand)

  ''' <summary>
  ''' Dictionary type keyed by command id, exposed through ById alongside the list.
  ''' </summary>
  Public Class CommandsById
    Inherits Dictionary(Of RemoteRequestCommand.CommandIdEnum, RemoteRequestCommand)
  End Class

  Private Sub New()
  End Sub

  Private Sub New(mt As MachineTool)
    MachineTool = mt
  End Sub

  Private _byId As New CommandsById
  Public ReadOnly Property ById As CommandsById
    Get
      Return _byId
    End Get
  End Property

  ''' <summary>
  ''' Returns Nothing when no machine tool is given, so every instance has a machine tool whose Id
  ''' keys the query and the default commands.
  ''' </summary>
  Public Shared Function Create(machineTool As MachineTool) As RemoteRequestCommands
    If Not machineTool Is Nothing Then
      Return New RemoteRequestCommands(machineTool)
    End If
    Return Nothing
  End Function

#Region "Common Property for all commands"

  Private _machineTool As MachineTool = Nothing
  Public Property MachineTool As MachineTool
    Get
      Return _machineTool
    End Get
    Private Set(value As MachineTool)
      _machineTool = value
    End Set
  End Property
#End Region


#Region "Database Integration"

  Public Sub Refresh()
    If MachineTool Is Nothing Then Return
    If Not MachineTool.IsRemoteRequestCommandEnabled Then Return
    ' The timing check runs before any loading, so a skipped refresh leaves the current list and
    ' dictionary unchanged.
    If Not TestIsReadyToRefresh() Then Return
    ' Common settings are refreshed before MakeDefaultList because each default command is created
    ' from them.
    CommandCommon.Refresh()
    MakeDefaultList()
    Dim connection As New OleDb.OleDbConnection(GlobalData.MyRoot.Configuration.DbConfig.ConnectionString())
    Dim sql As String
    Try
      sql = String.Format("SELECT * FROM [{0}] WHERE [{1}] = {2} ",
                           TableName, RemoteRequestCommand.ColumnEnum.ConnectionId.ToString, MachineTool.Id)
      Using dataAdapter As New OleDb.OleDbDataAdapter(sql, connection)
        Using dataSet As New DataSet()
          Try
            dataAdapter.Fill(dataSet)
            With dataSet.Tables(0)
              For Each dr As DataRow In .Rows
                FetchCustomizedProperties(dr, .Columns)
              Next
            End With
          Catch ex As Exception
            MessageBox.Show(ex.ToString)
          End Try
        End Using
      End Using
    Catch ex As Exception
      MessageBox.Show(ex.ToString)
    Finally
      If Not connection Is Nothing Then connection.Dispose()
    End Try
  End Sub

  Private Sub MakeDefaultList()
    Clear()
    For Each item As RemoteRequestCommand.CommandIdEnum In [Enum].GetValues(GetType(RemoteRequestCommand.CommandIdEnum))
      Dim command As RemoteRequestCommand = RemoteRequestCommand.CreateDefault(item, CommandCommon, MachineTool.Id)
      If Not command Is Nothing Then
        Add(command)
        ' If CreateDefault returns two commands with the same CommandId, ById.Add throws here.
        ById.Add(command.CommandId, command)
      End If
    Next
  End Sub

  Private Sub FetchCustomizedProperties(dr As DataRow, dcc As DataColumnCollection)
    For Each dc As DataColumn In dcc
      ' Only the CommandId column is read here, and Exit For ends the scan once it is found,
      ' whatever its value; the command reads the other columns itself.
      If dc.Caption.Equals(RemoteRequestCommand.ColumnEnum.CommandId.ToString, StringComparison.InvariantCultureIgnoreCase) Then
        Dim o As Object = dr(dc)
        If Not IsDBNull(o) AndAlso IsNumeric(o) Then
          Dim commandId As RemoteRequestCommand.CommandIdEnum = CInt(o)
          If [Enum].IsDefined(GetType(RemoteRequestCommand.CommandIdEnum), commandId) Then
            Try
              ' An id defined in the enum but with no default command, because CreateDefault
              ' returned Nothing for it, fails this lookup and shows a message instead.
              Dim item As RemoteRequestCommand = ById(commandId)
              item.UpdateCustomizableProperties(dr, dcc)
            Catch ex As Exception
              MessageBox.Show(String.Format("Cannot find command ""{0}""", commandId.ToString))
            End Try
          End If
        End If
        Exit For
      End If
    Next
  End Sub

  ''' <summary>
  ''' FromBinary(0) serves as the marker for no refresh so far; _lastUpdate keeps it until the first
  ''' refresh.
  ''' </summary>
  Private _defaultDate As Date = Date.FromBinary(0)
  Private _lastUpdate As Date = Date.FromBinary(0)
  Private Const _refreshThresholdInSeconds As Long = 300
  ''' <summary>
  ''' Returns True on the first call and afterwards only when more than 300 seconds have passed,
  ''' stamping the current time on each True; a call 200 seconds after the last refresh returns
  ''' False, and one at 301 seconds returns True.
  ''' </summary>
  Private Function TestIsReadyToRefresh() As Boolean
    Dim refreshDate As Date = Date.Now
    If _lastUpdate.Equals(_defaultDate) Then
      _lastUpdate = refreshDate
      Return True
    End If
    Dim refreshSpan As TimeSpan = refreshDate.Subtract(_lastUpdate)
    If refreshSpan.TotalSeconds > _refreshThresholdInSeconds Then
      _lastUpdate = refreshDate
      Return True
    End If
    Return False
  End Function

  Private _commandCommon As RemoteRequestCommandCommon = Nothing
  Public ReadOnly Property CommandCommon() As RemoteRequestCommandCommon
    Get
      If _commandCommon Is Nothing Then
        _commandCommon = RemoteRequestCommandCommon.Create(MachineTool)
      End If
      Return _commandCommon
    End Get
  End Property
  Private Const _tableName As String = "RemoteRequestCommandDetails"
  Public ReadOnly Property TableName As String
    Get
      Return _tableName
    End Get
  End Property

  ''' <summary>
  ''' Shadows List.Clear so that clearing through this type also empties ById; a call made through a
  ''' List(Of RemoteRequestCommand) reference runs the base Clear and leaves ById untouched.
  ''' </summary>
  Public Shadows Sub Clear()
    MyBase.Clear()
    ById.Clear()
  End Sub

#End Region

End Class
