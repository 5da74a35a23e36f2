' Holds the state values of one StateList, loaded from the state value table, and indexes them by
' record id in a private dictionary alongside the list itself. Refresh is the only place that
' fills both stores. ItemById calls Refresh first, so each lookup reloads the owner's rows from
' the database. The collection also supplies table and field names to the membership framework.
Option Explicit On
Imports System.Windows


Namespace MachineEvent

Public Class StateValues : Inherits List(Of StateValue) : Implements Membership.Members
    Private Sub New()
    End Sub
    Private Sub New(ByVal owner As StateList)

        Me.Owner = owner
    End Sub
    Public Shared Function Create(ByVal owner As StateList) As StateValues
        Return New StateValues(owner)
    End Function
    Public Property Owner() As StateList
        Get
            Return _owner
        End Get
        Private Set(ByVal value As StateList)
            _owner = value
        End Set
    End Property
    Private _owner As StateList = Nothing
    Public ReadOnly Property TableName() As String
        Get
            Return _tableName
        End Get
    End Property
    Private _tableName As String = "ME2StateValue"
    Public Sub Refresh() Implements Membership.Members.Refresh
        ' Both stores are emptied before the owner check, so a collection created without an owner
        ' is always empty after Refresh.
        Clear()
        _dictionary.Clear()
        If Owner Is Nothing Then Exit Sub
        Using conn As New OleDb.OleDbConnection(GlobalData.MyRoot.Configuration.DbConfig.ConnectionString)
            Try
                ' Rows are filtered to the owner's record id and ordered by ValueNumber, so the
                ' list keeps sort-position order.
                Dim selectSql As String = String.Format("SELECT * FROM [{0}] WHERE [{1}] = {2} ORDER BY {3}", TableName, StateValue.ColumnEnum.ListRecordId, Owner.RecordId, StateValue.ColumnEnum.ValueNumber)
                Using da As New OleDb.OleDbDataAdapter(selectSql, conn)
                    Using ds As New DataSet
                        Try
                            da.Fill(ds)
                            If ds.Tables.Count = 0 Then Exit Sub
                            With ds.Tables(0)
                                For Each dr As System.Data.DataRow In .Rows
                                    ' Rows that StateValue rejects are skipped and reach neither
                                    ' store. A second row with a RecordId already present makes
                                    ' the dictionary Add throw, which ends the loop and shows the
                                    ' exception in a message box.
                                    Dim stateValue As StateValue = StateValue.LoadFromDataRow(dr, .Columns)
                                    If stateValue IsNot Nothing Then
                                        Me.Add(stateValue)
                                        _dictionary.Add(stateValue.RecordId, stateValue)
                                    End If
                                Next dr
                            End With
                        Catch ex As Exception
                            MessageBox.Show(ex.ToString)
                        End Try
                    End Using
                End Using
            Catch ex As Exception
                MessageBox.Show(ex.ToString)
            End Try
        End Using
    End Sub
    Public Function ItemById(ByVal itemId As Integer) As StateValue
        Dim result As StateValue = Nothing
        Refresh()
        Try
            ' A missing id throws from the dictionary and is turned into Nothing.
            result = _dictionary.Item(itemId)
        Catch ex As Exception
            result = Nothing
        End Try
        Return result
    End Function
    Public ReadOnly Property IdFieldName() As String Implements Membership.Members.IdFieldName
        Get
            Return StateValue.ColumnEnum.RecordId.ToString
        End Get
    End Property
    Public Function IsValidMember(ByVal member As Object) As Boolean Implements Membership.Members.IsValidMember
        If member Is Nothing Then Return False
        If TypeOf member Is StateValue Then Return True
        Return False
    End Function
    Public ReadOnly Property MemberIdFieldName() As String Implements Membership.Members.MemberIdFieldName
        Get
            Return _memberIdFieldName
        End Get
    End Property
    Private Const _memberIdFieldName As String = "StateValueId"
    ''' <summary>
    ''' Implements the interface table name privately and returns the same value as the public
    ''' TableName.
    ''' </summary>
    Private ReadOnly Property MembersTableName() As String Implements Membership.Members.TableName
        Get
            Return TableName
        End Get
    End Property
    Private _dictionary As New Dictionary(Of Integer, StateValue)
End Class

End Namespace
