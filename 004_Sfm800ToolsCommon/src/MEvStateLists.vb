Option Explicit On
Option Strict On

Imports Sfm800DbStructure

''' <summary>
''' A collection of MEvStateLists.
''' </summary>
Public Class MEvStateLists : Inherits List(Of MEvStateList) : Implements IMemberContainers

    'Database table and fields.
    Private Const m_meslscTableName As String = "ME2StateList"
    Private Const m_meslscRecordIdField As String = "RecordId"
    Private Const m_meslscNameField As String = "Name"
    Private Const m_meslscNumberField As String = "Number"
    Private Const m_meslscOkToModifyField As String = "OkToModify"
    Private Const m_meslscOkToRemoveField As String = "OkToRemove"

    ''' <summary>
    ''' Keyed by RecordId. Dictionary.Add throws on a repeated key, so two rows with the same
    ''' RecordId make Refresh fail partway through.
    ''' </summary>
    Private m_DictionaryRecordId As New Dictionary(Of Integer, MEvStateList)
    ''' <summary>
    ''' Set once a load has started, and cleared again if that load fails.
    ''' </summary>
    Private IsRefreshed As Boolean = False

#Region "MemberContainers Interface"

    ''' <summary>
    ''' Returns the member container for the key value.
    ''' </summary>
    ''' <param name="intId">The key value.</param>
    ''' <returns>Returns the member container for the key value.</returns>
    ''' <remarks>Since state lists are not key or identifier, returns the record Id.</remarks>
    Public Function ContainerById(ByVal intId As Integer) As IMemberContainer _
    Implements IMemberContainers.ContainerById
        ' Goes through ItemByRecordId, so the first lookup also loads the table.
        Return ItemByRecordId(intId)
    End Function   'ContainerById

    Public ReadOnly Property ContainerIdField As String _
    Implements IMemberContainers.ContainerIdField
        Get
            Return "StateListId"
        End Get
    End Property   'ContainerIdField

    ''' <summary>
    ''' Gets the field to use as a primary key for this table.
    ''' </summary>
    ''' <returns>Returns the RecordId field name.</returns>
    ''' <remarks>Since Machine Event state lists do not have a number, 
    ''' the real primary key is the RecordId field.</remarks>
    Public ReadOnly Property IdField As String
        Get
            Return RecordIdField
        End Get
    End Property

    Public Function IsMemberContainer(ByVal obj As Object) As Boolean _
    Implements IMemberContainers.IsMemberContainer
        If obj Is Nothing Then Return False
        ' Exact type match: an object of a type derived from MEvStateList is not accepted.
        Return GetType(MEvStateList).Equals(obj.GetType)
    End Function   'IsMemberContainer

    Public ReadOnly Property TableName As String _
    Implements IMemberContainers.TableName
        Get
            Return m_meslscTableName
        End Get
    End Property   'TableName

    Public ReadOnly Property TypeName As String Implements IMemberContainers.TypeName
        Get
            Return "Machine Event State List"
        End Get
    End Property   'TypeName

    Public ReadOnly Property TypeNamePlural As String Implements IMemberContainers.TypeNamePlural
        Get
            Return "Machine Event State Lists"
        End Get
    End Property   'TypeNamePlural

#End Region   'MemberContainers Interface

    Public ReadOnly Property RecordIdField As String
        Get
            Return m_meslscRecordIdField
        End Get
    End Property   'RecordIdField

    ''' <summary>
    ''' Refreshes the MEvStateLists collection by reading all the records from 
    ''' the ME2StateList table.
    ''' </summary>
    Public Sub Refresh()

        ' The flag is set before the query runs. If the connection or reader throws, the flag is
        ' cleared again so a later call tries the load again.
        If IsRefreshed Then Exit Sub
        IsRefreshed = True
        ' The list and the dictionary are cleared together so they always hold the same items.
        Clear()
        m_DictionaryRecordId.Clear()

        Try
        Using cn As New OleDb.OleDbConnection(Common.DbConfig.ConnectionString)

            cn.Open()

            Using cmd As OleDb.OleDbCommand = cn.CreateCommand
                cmd.CommandText = "SELECT * FROM " & Common.SQLDelimit(TableName)

                Using reader As OleDb.OleDbDataReader = cmd.ExecuteReader

                    'MEvStateList Record field values.
                    Dim intRecordId As Integer
                    Dim intNumber As Integer
                    Dim strName As String
                    Dim blnOkToModify As Boolean
                    Dim blnOkToRemove As Boolean

                    While reader.Read
                        intRecordId = 0
                        intNumber = 0
                        strName = ""
                        blnOkToModify = False
                        blnOkToRemove = False

                        ' Fields are matched by column name, so column order does not matter.
                        ' Extra columns are ignored, and a missing column keeps the default set
                        ' above.
                        For intIndex = 0 To reader.FieldCount - 1

                            Dim blnIsDbNull As Boolean = reader.IsDBNull(intIndex)
                            Select Case reader.GetName(intIndex)
                                ' RecordId is not checked for DBNull, so a null RecordId makes
                                ' CInt throw.
                                Case m_meslscRecordIdField : intRecordId = CInt(reader.Item(intIndex))
                                Case m_meslscNameField : If Not blnIsDbNull Then strName = CStr(reader.Item(intIndex))
                                Case m_meslscNumberField : If Not blnIsDbNull Then intNumber = CInt(reader.Item(intIndex))
                                Case m_meslscOkToModifyField : If Not blnIsDbNull Then blnOkToModify = CBool(reader.Item(intIndex))
                                Case m_meslscOkToRemoveField : If Not blnIsDbNull Then blnOkToRemove = CBool(reader.Item(intIndex))
                            End Select
                        Next   'Record Field

                        Dim oItem As New MEvStateList(Me, intRecordId, intNumber, strName, blnOkToModify, blnOkToRemove)
                        If Not oItem Is Nothing Then
                            Add(oItem)
                            ' The item is already in the list when this Add runs. A duplicate
                            ' RecordId throws here, leaving the list with one more item than the
                            ' dictionary.
                            m_DictionaryRecordId.Add(oItem.RecordId, oItem)
                        End If
                    End While   'Record
                End Using   'Reader
            End Using   'Cmd
        End Using   'cn
        Catch
            IsRefreshed = False
            Throw
        End Try
        
    End Sub   'Refresh

    ''' <summary>
    ''' Returns the MEvStateList matching the record Id or Nothing
    ''' if the record Id is not present.
    ''' </summary>
    ''' <param name="intRecordId">The record Id.</param>
    ''' <returns>Returns the MEvStateList matching the record Id or Nothing
    ''' if the record Id is not present.</returns>
    Private Function ItemByRecordId(ByVal intRecordId As Integer) As MEvStateList
        ' Loads the table on first use.
        Refresh()
        Try
            ' Dictionary.Item throws KeyNotFoundException for an absent id. The catch turns that
            ' into a Nothing result.
            Return m_DictionaryRecordId.Item(intRecordId)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function   'ItemByRecordId

End Class   'MEvStateLists
