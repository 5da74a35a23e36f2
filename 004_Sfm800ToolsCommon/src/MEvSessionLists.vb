' Holds the session list rows of the ME2SessionList table, both in the list itself and in a
' dictionary keyed by RecordId. Refresh reads the table once per instance and builds each
' MEvSessionList with this collection as its parent. ContainerById looks items up through
' ItemByRecordId, which triggers that load first. The IMemberContainers members report the table
' name, the display names and the id column name used for containers.
Option Explicit On
Option Strict On

Imports System.Data.OleDb
Imports Sfm800DbStructure.Common

Public Class MEvSessionLists
  Inherits List(Of MEvSessionList)
  Implements IMemberContainers

  ''' <summary>
  ''' Table and column names used by Refresh; the field constants must match the names GetName
  ''' returns, because Refresh selects on them.
  ''' </summary>
  Private Const m_meslscTableName As String = "ME2SessionList"
  Private Const m_meslscRecordIdField As String = "RecordId"
  Private Const m_meslscNameField As String = "Name"
  Private Const m_meslscNumberField As String = "Number"
  Private Const m_meslscOkToModifyField As String = "OkToModify"
  Private Const m_meslscOkToRemoveField As String = "OkToRemove"

#Region "Constructor"

  ' ------------------------------------------------------------------------------
  ' Constructor
  ' ------------------------------------------------------------------------------

  Public Sub New()
    MyBase.New()
  End Sub

#End Region   ' Constructor

#Region "IMemberContainers Implementation"

  ' ------------------------------------------------------------------------------
  ' IMemberContainers Implementation
  ' ------------------------------------------------------------------------------

#Region "ContainerById"

  ' ContainerById - Implementation
  Public Function ContainerById(ByVal intId As Integer) As IMemberContainer Implements IMemberContainers.ContainerById
    Return ItemByRecordId(intId)
  End Function

#End Region   ' ContainerById

#Region "ContainerIdFieldName"

  ' ContainerIdFieldName - Implementation
  Public ReadOnly Property ContainerIdField() As String Implements IMemberContainers.ContainerIdField
    Get
      ' Reports SessionListId rather than IdField's RecordId: interface callers get this name,
      ' while IdField gives the key column of the list table itself.
      Return "SessionListId"
    End Get
  End Property

#End Region   ' ContainerIdFieldName

#Region "IsMemberContainer"

  ' IsMemberContainer - Implementation
  Public Function IsMemberContainer(ByVal obj As Object) As Boolean Implements IMemberContainers.IsMemberContainer
    If obj Is Nothing Then
      Return False
    Else
      ' Accepts only objects whose runtime type is exactly MEvSessionList; Nothing returns False.
      Return GetType(MEvSessionList).Equals(obj.GetType())
    End If
  End Function

#End Region   ' IsMemberContainer

#Region "TableName"

  ' TableName - Implementation
  Public ReadOnly Property TableName() As String Implements IMemberContainers.TableName
    Get
      Return m_meslscTableName
    End Get
  End Property

#End Region   ' TableName

#Region "TypeName"

  ' TypeName - Implementation
  Public ReadOnly Property TypeName() As String Implements IMemberContainers.TypeName
    Get
      Return "Machine Event Session List"
    End Get
  End Property

#End Region   ' TypeName

#Region "TypeNamePlural"

  ' TypeNamePlural - Implementation
  Public ReadOnly Property TypeNamePlural() As String Implements IMemberContainers.TypeNamePlural
    Get
      Return "Machine Event Session Lists"
    End Get
  End Property

#End Region   ' TypeNamePlural

#End Region   ' IMemberContainers Implementation

#Region "ItemByRecordId"

  ''' <summary>
  ''' Kept in step with the list by Refresh, which clears both and adds each row to both.
  ''' </summary>
  Private m_DictionaryRecordId As New Dictionary(Of Integer, MEvSessionList)

  ' ItemByRecordId
  Private Function ItemByRecordId(ByVal intRecordId As Integer) As MEvSessionList
    ' Loads the table on first use, so a lookup on a fresh collection queries the database once;
    ' later lookups use the cached dictionary.
    Refresh()
    Dim oSessionList As MEvSessionList = Nothing
    Try
      ' A missing id makes the dictionary indexer throw, and the exception is caught, so the
      ' method returns Nothing; for example, id 42 with no such row gives Nothing.
      oSessionList = m_DictionaryRecordId(intRecordId)
    Catch ex As Exception
      ' not in list - Fine. 
    End Try
    Return oSessionList
  End Function

#End Region   ' ItemByRecordId

#Region "IdField"

  ' IdField
  Public ReadOnly Property IdField() As String
    Get
      Return m_meslscRecordIdField
    End Get
  End Property

#End Region   ' IdField

#Region "Refresh"

  Private IsRefreshed As Boolean = False

  ' Refresh
  Public Sub Refresh()
    ' The flag is set before the query runs. If loading throws, the flag is cleared again so a
    ' later call reloads the rows.
    If Me.IsRefreshed Then
      Exit Sub
    Else
      Me.IsRefreshed = True
    End If

    Try

    ' Both the list and the dictionary are emptied before reading, so a reload after a failed
    ' attempt does not add rows twice.
    Me.Clear()
    m_DictionaryRecordId.Clear()
    Using oDbConnection As New OleDbConnection(Sfm800DbStructure.Common.DbConfig.ConnectionString())
      oDbConnection.Open()
      Dim oDbCommand As OleDbCommand = oDbConnection.CreateCommand()
      ' Selects every column; columns not named in the constants fall through the Select Case and
      ' are ignored.
      oDbCommand.CommandText = "SELECT * FROM " & Sfm800DbStructure.Common.SQLDelimit(Me.TableName)
      Using oDataReader As OleDbDataReader = oDbCommand.ExecuteReader()
        Do While oDataReader.Read()

          Dim iSessionListRecordId As Integer = 0
          Dim strSessionListName As String = ""
          Dim intSessionListNumber As Integer = 0
          Dim blnSessionListOkToModify As Boolean = False
          Dim blnSessionListOkToRemove As Boolean = False

          ' Each row starts from defaults (RecordId 0, empty name, Number 0, flags False); a
          ' DBNull in Name, Number or either flag keeps that default.
          For iDataRecordField As Integer = 0 To oDataReader.FieldCount - 1
            Dim blnIsDbNull As Boolean = oDataReader.IsDBNull(iDataRecordField)
            Dim strFieldName As String = oDataReader.GetName(iDataRecordField)

            Select Case strFieldName
              Case m_meslscRecordIdField
                iSessionListRecordId = CInt(oDataReader(iDataRecordField))
              Case m_meslscNameField
                If Not blnIsDbNull Then strSessionListName = CStr(oDataReader(iDataRecordField))
              Case m_meslscNumberField
                If Not blnIsDbNull Then intSessionListNumber = CInt(oDataReader(iDataRecordField))
              Case m_meslscOkToModifyField
                If Not blnIsDbNull Then blnSessionListOkToModify = CBool(oDataReader(iDataRecordField))
              Case m_meslscOkToRemoveField
                If Not blnIsDbNull Then blnSessionListOkToRemove = CBool(oDataReader(iDataRecordField))
            End Select
          Next

          Dim oSessionList As New MEvSessionList(Me, iSessionListRecordId, intSessionListNumber, strSessionListName, blnSessionListOkToModify, blnSessionListOkToRemove)
          If Not (oSessionList Is Nothing) Then
            Me.Add(oSessionList)
            ' A second row with the same RecordId makes Dictionary.Add throw; the Catch then
            ' clears the flag and rethrows, leaving the list partly filled until the next Refresh.
            m_DictionaryRecordId.Add(oSessionList.RecordId, oSessionList)
          End If
        Loop
      End Using     ' oDataReader
    End Using ' oDbConnection
    Catch
      Me.IsRefreshed = False
      Throw
    End Try
  End Sub

#End Region   ' Refresh

End Class
