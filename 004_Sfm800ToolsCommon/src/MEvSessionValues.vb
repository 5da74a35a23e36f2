' Loads and indexes the values that belong to one session list, and tracks which value is the
' default for each session role. Refresh runs a single query filtered on the parent's RecordId,
' turns each row into an MEvSessionValue and adds it through AddValue. Later lookups by label or
' role call Refresh first but reuse the loaded data. DataValueDefaultValue reports the default for
' the Mark role.
Option Explicit On
Option Strict On

Imports System.Data.OleDb
Imports Sfm800DbStructure.Common
Imports Sfm800ToolsCommon.MEvConstants

Partial Public Class MEvSessionValues
  Inherits MEvValueCollection

  Private Const m_mesvscTableName As String = "ME2SessionValue"

#Region "Constructor"

  ' -------------------------------------------------------------------------------
  ' Constructor 
  ' -------------------------------------------------------------------------------

  Private Sub New()
    ' nothing
  End Sub

  Public Sub New(ByVal oParent As MEvSessionList)
    MyBase.New()

    Me.Parent = oParent
  End Sub

#End Region   ' Constructor

#Region "Parent"

  ' Parent - Member Store
  Private m_Parent As MEvSessionList = Nothing

  Public Property Parent As MEvSessionList
    Get
      If m_Parent Is Nothing Then
        ' Without a parent, a blank MEvSessionList is created; its RecordId of 0 makes Refresh
        ' select rows with ListRecordId = 0.
        m_Parent = MEvSessionList.MakeUninitialized()
      End If
      Return m_Parent
    End Get

    Private Set(ByVal value As MEvSessionList)
      m_Parent = value
    End Set
  End Property

#End Region   ' Parent

#Region "DataValueDefaultValue"

  ' DataValueDefaultValue - Overrides
  Public Overrides ReadOnly Property DataValueDefaultValue() As MEvDataValue
    Get
      Return Me.DefaultValue(EMEvSessionRoleId.Mark)
    End Get
  End Property

#End Region   ' DataValueDefaultValue

#Region "Role Values properties"

  Private m_aDefaultValue() As MEvSessionValue
  Private m_intDefaultValueSize As Integer = 0

  Default Friend Property DefaultValue(enmRole As EMEvSessionRoleId) As MEvSessionValue
    Get
      Me.Refresh()
      ' Roles below zero or beyond the array's current length return Nothing; for example, with
      ' defaults stored for roles 0 to 2, role 5 returns Nothing.
      If (enmRole < 0) OrElse (m_aDefaultValue.Length() <= enmRole) Then
        Return Nothing
      Else
        Return m_aDefaultValue(enmRole)
      End If
    End Get
    Set(value As MEvSessionValue)

      ' Undefined role values, and negative ones, leave the defaults unchanged.
      If Not [Enum].IsDefined(GetType(EMEvSessionRoleId), enmRole) Then
        ' Unknown constant - do nothing
        Exit Property
      End If

      If (enmRole) < 0 Then
        Exit Property
      End If

      ' The array grows only when needed: setting role 3 on an empty array reallocates it to four
      ' slots (indexes 0 to 3), keeps existing entries, and records size 4.
      If m_intDefaultValueSize < (enmRole + 1) Then
        ReDim Preserve m_aDefaultValue(enmRole)
        m_intDefaultValueSize = m_aDefaultValue.Length()
      End If

      ' Clears IsDefault on every session value of this role in the collection before flagging the
      ' new one, so at most one stored value per role stays marked; passing Nothing just clears
      ' them.
      For Each oDataValue As MEvDataValue In Me
        Dim oSessionValue = TryCast(oDataValue, MEvSessionValue)
        If oSessionValue IsNot Nothing Then
          If oSessionValue.SessionRoleId = enmRole Then
            oSessionValue.IsDefault = False
          End If
        End If
      Next

      If value IsNot Nothing Then
        value.IsDefault = True
      End If

      m_aDefaultValue(enmRole) = value

    End Set
  End Property

#End Region   ' Role values properties and private members

#Region "ValueItemByLabel"

  Private m_DictionaryByLabel As New Dictionary(Of String, MEvSessionValue)
  Private m_DictionaryByKey As New Dictionary(Of String, MEvSessionValue)

  ' ValueItemByLabel 
  Public Overrides Function DataValueItemByLabel(ByVal strLabel As String) As MEvDataValue
    Return ItemByLabel(strLabel)
  End Function

  ' ItemByLabel
  Public Function ItemByLabel(ByVal strLabel As String) As MEvSessionValue
    Refresh()
    Dim oSessionValue As MEvSessionValue = Nothing
    Try
      ' A label not in the dictionary makes the indexer throw, and the catch turns that into a
      ' Nothing result.
      oSessionValue = m_DictionaryByLabel(strLabel)
    Catch ex As Exception
      ' not in list - Fine. 
    End Try
    Return oSessionValue
  End Function

#End Region   ' ItemByLabel

#Region "Refresh"

  Private IsRefreshed As Boolean = False
  Private m_blnRefreshError As Boolean = False

  Public Overrides Sub Refresh()
    If Me.IsRefreshed Then
      Exit Sub
    Else
      ' Loads once per instance. The flag is set before the query and cleared again if the
      ' load fails, so a failed load is retried.
      Me.IsRefreshed = True
    End If

    ClearAll()

    Try
    Using oDbConnection As New OleDbConnection(Sfm800DbStructure.Common.DbConfig.ConnectionString())
      oDbConnection.Open()

      Dim oDbCommand As OleDbCommand = oDbConnection.CreateCommand()
      ' The column name comes from the field enum, and the parent's integer RecordId is appended
      ' directly; list 7 gives a WHERE clause of ListRecordId = 7, with the table and column names
      ' delimited by SQLDelimit.
      oDbCommand.CommandText = "SELECT * FROM " & Sfm800DbStructure.Common.SQLDelimit(Me.TableName()) & " WHERE " & Sfm800DbStructure.Common.SQLDelimit(MEvSessionValue.EFieldId.ListRecordId.ToString) & " = " & Me.Parent.RecordId
      Using oDataReader As OleDbDataReader = oDbCommand.ExecuteReader()
        Do While oDataReader.Read()
          Dim oSessionValue As MEvSessionValue = MEvSessionValue.CreateFromDataRecord(Me, oDataReader, False)

          ' A row marked as default for a role that already has a recorded default sets
          ' m_blnRefreshError; the row is still added.
          If oSessionValue.IsDefault Then
            If (Me.DefaultValue(oSessionValue.SessionRoleId) IsNot Nothing) Then
              m_blnRefreshError = True
            End If
          End If

          AddValue(oSessionValue)
        Loop
      End Using ' oDataReader
    End Using ' oDbConnection
    Catch
      Me.IsRefreshed = False
      Throw
    End Try
  End Sub

#End Region   ' Refresh

#Region "Table name"

  ' Table name
  Friend ReadOnly Property TableName() As String
    Get
      Return m_mesvscTableName
    End Get
  End Property

#End Region   ' Table name

End Class
