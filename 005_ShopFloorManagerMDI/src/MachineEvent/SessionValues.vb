' Holds the values of one SessionList and meets the Members contract for the ME2SessionValue
' table. Refresh reloads the collection from the database, filtered by the owner's record id and
' sorted by value number. It also copies each loaded item into a dictionary keyed by record id.
' ItemById runs Refresh before every lookup, so each call queries the database.
Imports System.Windows
Imports ShopFloorManagerMDI.Tools.Extensions
Imports ShopFloorManagerMDI.Membership

Namespace MachineEvent
  Public Class SessionValues
    Inherits List(Of SessionValue)
    Implements Members

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The owner supplies the list id used in the query filter; without an owner, Refresh leaves
    ''' the collection empty.
    ''' </summary>
    Private Sub New(owner As SessionList)
      Me.Owner = owner
    End Sub

    Public Shared Function Create(owner As SessionList) As SessionValues
      Return New SessionValues(owner)
    End Function

    Private _owner As SessionList = Nothing
    Public Property Owner As SessionList
      Get
        Return _owner
      End Get
      Private Set(value As SessionList)
        _owner = value
      End Set
    End Property

    Private _tableName As String = "ME2SessionValue"
    Public ReadOnly Property TableName As String
      Get
        Return _tableName
      End Get
    End Property

    Private _dictionary As New Dictionary(Of Integer, SessionValue)

    Public Sub Refresh() Implements Membership.Members.Refresh
      ' The list and the dictionary are both cleared first so they stay in step, even when there
      ' is no owner or loading stops partway.
      Clear()
      _dictionary.Clear()
      If Owner Is Nothing Then Return
      Dim connection As New OleDb.OleDbConnection(GlobalData.MyRoot.Configuration.DbConfig.ConnectionString())
      Try
        ' Column names come from the ValueBase.ColumnEnum member names; for an owner with record
        ' id 7 the filter reads [ListRecordId] = 7, ordered by ValueNumber.
        Dim sql As String = String.Format("SELECT * FROM [{0}] WHERE [{1}] = {2} ORDER BY {3}",
                                  TableName, ValueBase.ColumnEnum.ListRecordId, Owner.RecordId, ValueBase.ColumnEnum.ValueNumber)
        Using dataAdapter As New OleDb.OleDbDataAdapter(sql, connection)
          Using dataSet As New DataSet()
            Try
              dataAdapter.Fill(dataSet)
              If dataSet.Tables.Count = 0 Then Exit Try
              With dataSet.Tables(0)
                For Each dr As DataRow In .Rows
                  Dim item As SessionValue = SessionValue.LoadFromDataRow(dr, .Columns)
                  If Not item Is Nothing Then
                    Add(item)
                    ' Dictionary.Add throws on a repeated record id; the handler below shows the
                    ' error, and rows loaded before that point stay in both stores.
                    _dictionary.Add(item.RecordId, item)
                  End If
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

    Public Function ItemById(itemId As Integer) As SessionValue
      Dim item As SessionValue = Nothing
      Refresh()
      Try
        ' An id missing from the dictionary raises an exception here, which is turned into a
        ' Nothing result.
        item = _dictionary(itemId)
      Catch ex As Exception
        item = Nothing
      End Try
      Return item
    End Function

    Public ReadOnly Property IdFieldName As String Implements Members.IdFieldName
      Get
        Return ValueBase.ColumnEnum.RecordId.ToString
      End Get
    End Property

    Public Function IsValidMember(member As Object) As Boolean Implements Members.IsValidMember
      If member Is Nothing Then Return False ' Null not allowed
      If TypeOf member Is SessionValue Then Return True ' Only one member class for now
      Return False
    End Function

    Public ReadOnly Property MemberIdFieldName As String Implements Members.MemberIdFieldName
      Get
        Return "SessionValueId"
      End Get
    End Property

    Private ReadOnly Property MembersTableName As String Implements Members.TableName
      Get
        Return TableName
      End Get
    End Property

  End Class
End Namespace
