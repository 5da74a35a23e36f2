'''<summary>Represents the set of running program instances.</summary>
Public Class ProgramInstances

  ''' <summary>
  ''' Keyed by ProgramInstance.InstanceKey, i.e. "Computer.ClientOrWinStation.ProcessType", so two
  ''' rows or files with the same computer, session and process type collide and Add throws.
  ''' </summary>
  Private _InstanceDictionary As New Dictionary(Of String, ProgramInstance)
  Private _Parent As Workstations = Nothing
  Private Sub New()
  End Sub
  Private Sub New(parent As Workstations)
    Me.Parent = parent
  End Sub
  Public Property Parent() As Workstations
    Get
      Return _Parent
    End Get
    Private Set(ByVal value As Workstations)
      _Parent = value
    End Set
  End Property
  ''' <summary>
  ''' Both constructors are private, so this is the only way to build the set, and it guarantees a
  ''' non-null Parent.
  ''' </summary>
  Public Shared Function Create(ByVal parent As Workstations) As ProgramInstances
    If (parent Is Nothing) Then
      Throw New ArgumentNullException("parent")
    End If
    Return New ProgramInstances(parent)
  End Function
  Public ReadOnly Property Items() As System.Collections.ObjectModel.ReadOnlyCollection(Of ProgramInstance)
    Get
      ' Copies the current values into a new list on each call, so a collection handed out earlier
      ' is not changed by a later Refresh.
      Return _InstanceDictionary.Values.ToList.AsReadOnly
    End Get
  End Property
	''' <summary>
	''' Order matters: the parent Workstations is refreshed first, the old instances are dropped,
	''' the list is rebuilt from the configured source, and only then is the new snapshot pushed
	''' back to the parent.
	''' </summary>
	Public Sub Refresh(ByVal uf As UserFeedback)
		If (Parent Is Nothing) Then
			Throw New InvalidOperationException("missing reference to owning Workstations object")
		End If
		Me.Parent.Refresh()
		_InstanceDictionary.Clear()
		Select Case modUtility.Parameters.InstanceSemaphoreModeId
			Case ChartParameters.EInstanceSemaphoreModeId.Database
				RefreshDatabase()
			Case ChartParameters.EInstanceSemaphoreModeId.SemaphoreXml
				RefreshXML(uf)
			Case Else	'no Case statement covered this Id
				' Reached after Clear, so an unknown mode leaves the set empty and UpdateInstances
				' is not called.
				Throw New InvalidOperationException(String.Format("unsupported InstanceSemaphoreModeId {0}", modUtility.Parameters.InstanceSemaphoreModeId.ToString))
		End Select
    Me.Parent.UpdateInstances(Items)
  End Sub
  ''' <summary>
  ''' Each row becomes one ProgramInstance via FromDB. A failure in cn.Open propagates because the
  ''' outer Try has no Catch, but any error while executing or reading is swallowed, leaving
  ''' whatever rows were added before it.
  ''' </summary>
  Private Sub RefreshDatabase()
    Using cn As New OleDb.OleDbConnection(Sfm800DbStructure.Common.DbConfig.ConnectionString)
      Try
        cn.Open()


        Dim query = ProgramInstance.DbMakeSelectQuery
        Debug.Print(query)
        Dim cmd = cn.CreateCommand
        cmd.CommandText = query

        Try
          Using dr = cmd.ExecuteReader
            Dim instance As ProgramInstance
            While (dr.Read)
              instance = ProgramInstance.FromDB(dr)
              If instance IsNot Nothing Then
                If Not(instance Is Nothing )
                  Debug.Print(instance.InstanceKey)
                  ' A duplicate key throws here and is caught below, which ends the read loop
                  ' early.
                  _InstanceDictionary.Add(instance.InstanceKey, instance)
                End If
              End If
            End While
          End Using
        Catch ex As Exception
          Dim e = ex
        End Try
      Finally
        If (cn IsNot Nothing) Then
          cn.Dispose()
        End If
      End Try
    End Using
  End Sub
  ''' <summary>
  ''' Reads instance files from DatabaseSupportFolder\Status\Instances, and a missing folder at any
  ''' level leaves the set empty without an error.
  ''' </summary>
  Private Sub RefreshXML(ByVal uf As UserFeedback)
    Dim fsp As Microsoft.VisualBasic.MyServices.FileSystemProxy = My.Computer.FileSystem
    Dim folderCount As Integer = 0
    Dim instanceCount As Integer = 0
    Dim baseFolder As String = Sfm800DbStructure.Common.DbConfig.DatabaseSupportFolder
    Debug.Print("Check " & baseFolder)
    If Not fsp.DirectoryExists(baseFolder) Then
      'database support folder does not exist. Either the program running is not connected to a
      'server's database or the program IS running on the database's server, but the database
      'is not running. Leave the list empty.
      Exit Sub
    End If
    Dim statusFolder = fsp.CombinePath(baseFolder, "Status")
    Debug.Print("Check " & statusFolder)
    If Not fsp.DirectoryExists(statusFolder) Then
      'The status folder must exist. Leave the list of instance empty.
      Exit Sub
    End If
    Dim instanceFolder = fsp.CombinePath(statusFolder, "Instances")
    Debug.Print("Check " & instanceFolder)
    If Not fsp.DirectoryExists(instanceFolder) Then
      'The instances folder MUST exist. Leave the list of instances empty.
      Exit Sub
    End If
    ' Files lying directly in the Instances folder are read first.
    For Each fname In fsp.GetFiles(instanceFolder)
      RefreshXMLParseInstanceFile(fname, uf, instanceCount)
    Next
    'Recurse folders
    Debug.Print("Instance folders")
    ' Then files two levels down are read, e.g. Instances\A\jdoe\x.xml. Files sitting directly in
    ' Instances\A are not read.
    For Each strInstanceFolder In fsp.GetDirectories(instanceFolder)
      folderCount = folderCount + 1
      Dim instanceFolderName = fsp.GetName(strInstanceFolder)
      Debug.Print(folderCount & "." & vbTab & strInstanceFolder)
      Dim usernameFolderCount As Integer = 0
      For Each strUsernameFolder In fsp.GetDirectories(strInstanceFolder)
        usernameFolderCount = usernameFolderCount + 1
        Dim usernameFolderName = fsp.GetName(strUsernameFolder)
        Debug.Print(vbTab & usernameFolderCount & "." & vbTab & usernameFolderName)
        For Each fname In fsp.GetFiles(strUsernameFolder)
          RefreshXMLParseInstanceFile(fname, uf, instanceCount)
        Next
      Next
    Next
  End Sub
  ''' <summary>
  ''' instanceCount is ByRef so numbering in the debug output runs across every folder of one
  ''' RefreshXML pass.
  ''' </summary>
  Private Sub RefreshXMLParseInstanceFile(ByVal instanceFile As String, ByVal uf As UserFeedback, ByRef instanceCount As Integer)
    Dim fsp As Microsoft.VisualBasic.MyServices.FileSystemProxy = My.Computer.FileSystem
    instanceCount = instanceCount + 1
    Dim instanceFileName = fsp.GetName(instanceFile)
    Debug.Print(vbTab & vbTab & instanceCount & "." & vbTab & instanceFileName)
    ' FromXML returns Nothing for a file that fails to load or whose root is not SfInstanceData,
    ' and such files are skipped.
    Dim instance = ProgramInstance.FromXML(instanceFile, uf)
		If instance IsNot Nothing Then
			Debug.Print(instance.InstanceKey)
      ' Unlike the database path, a duplicate key here is not caught and aborts Refresh.
      _InstanceDictionary.Add(instance.InstanceKey, instance)
    End If
  End Sub
End Class
