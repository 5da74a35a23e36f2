' Builds StateList objects from database rows and tells the membership framework which table and
' id columns hold state lists. LoadFromDataRow matches each row column to a ColumnEnum member by
' caption and passes the collected values to StateList.Create. The table name, id field name and
' container id field name are constants or enum names. The collection itself is a list of
' StateList and starts empty.
Option Explicit On
Imports System.Windows

Namespace MachineEvent

Public Class StateLists : Inherits List(Of StateList) : Implements Membership.Containers
    Private Sub New()
    End Sub
    Public Shared Function Create() As StateLists
        Return New StateLists
    End Function
    Public Sub Refresh()
        Try
            Throw New ApplicationException("Exception Occured")
        Catch ex As Exception
            MessageBox.Show("Refresh state lists not implemented yet")
        End Try
    End Sub
    ''' <summary>
    ''' Member names double as column captions: LoadFromDataRow and IdFieldName rely on ToString of
    ''' these names, so renaming a member changes which column is read.
    ''' </summary>
    Public Enum ColumnEnum
        RecordId
        Name
        Number
        OkToModify
        OkToRemove
    End Enum
    Public Function IsValidContainer(ByVal container As Object) As Boolean Implements Membership.Containers.IsValidContainer
        If container Is Nothing Then Return False
        ' Only StateList instances are accepted; any other type, including a StateValue, is not a
        ' valid container.
        Return TypeOf container Is StateList
    End Function
    Public ReadOnly Property ContainerIdFieldName() As String Implements Membership.Containers.ContainerIdFieldName
        Get
            Return _containerIdFieldName
        End Get
    End Property
    Private Const _containerIdFieldName As String = "StateListId"
    Public ReadOnly Property IdFieldName() As String Implements Membership.Containers.IdFieldName
        Get
            Return StateLists.ColumnEnum.RecordId.ToString
        End Get
    End Property
    Public ReadOnly Property TableName() As String Implements Membership.Containers.TableName
        Get
            Return _tableName
        End Get
    End Property
    Private Const _tableName As String = "ME2StateList"
    Public Function LoadFromDataRow(ByVal dr As System.Data.DataRow, ByVal dcs As System.Data.DataColumnCollection) As Membership.Container Implements Membership.Containers.LoadFromDataRow
        If dr Is Nothing Then Return Nothing
        If dcs Is Nothing Then Return Nothing
        Dim dc As System.Data.DataColumn
        Dim stateListId As Integer = 0
        Dim stateListName As String = ""
        Dim number As Integer = 0
        Dim okToModify As Boolean = False
        Dim okToRemove As Boolean = False
        ' Every column is compared with every enum name, ignoring case, so a caption of "recordid"
        ' still fills stateListId. Columns with no matching name are skipped.
        For Each dc In dcs
            For Each key As ColumnEnum In System.Enum.GetValues(GetType(ColumnEnum))
                If key.ToString.Equals(dc.Caption, StringComparison.InvariantCultureIgnoreCase) Then
                    Dim value As Object = dr(dc)
                    ' A null or non-numeric field leaves its default, so a row with a null
                    ' RecordId ends with 0 and StateList.Create returns Nothing.
                    If Not IsDBNull(value) Then
                        Select Case key
                            Case ColumnEnum.RecordId
                                If IsNumeric(value) Then stateListId = CInt(value)
                            Case ColumnEnum.Name
                                stateListName = value.ToString
                            Case ColumnEnum.Number
                                If IsNumeric(value) Then number = CInt(value)
                            Case ColumnEnum.OkToModify
                                okToModify = CType(value, Boolean)
                            Case ColumnEnum.OkToRemove
                                okToRemove = CType(value, Boolean)
                        End Select
                    End If
                End If
            Next key
        Next dc
        Return StateList.Create(stateListId, stateListName, number, okToModify, okToRemove)
    End Function
End Class

End Namespace
