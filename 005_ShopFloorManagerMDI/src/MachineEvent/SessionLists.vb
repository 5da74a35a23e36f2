' Collects session list records and meets the Containers contract by supplying the ME2SessionList
' table name, the id field names and a loader that turns a data row into a SessionList.
' LoadFromDataRow matches each column caption against the ColumnEnum names without regard to case.
' It passes the gathered values to SessionList.Create, so an incomplete row yields Nothing.
Imports System.Windows
Imports ShopFloorManagerMDI.Tools.Extensions
Imports ShopFloorManagerMDI.Membership

Namespace MachineEvent
  Public Class SessionLists
    Inherits List(Of SessionList)
    Implements Containers

    ''' <summary>
    ''' Member names double as column captions: LoadFromDataRow compares captions with them and
    ''' IdFieldName returns one, so renaming a member changes which column is read.
    ''' </summary>
    Public Enum ColumnEnum
      RecordId ' int
      Name ' text
      Number ' int
      OkToModify ' boolean
      OkToRemove ' boolean
    End Enum

    Private Sub New()
    End Sub

    Public Shared Function Create() As SessionLists
      Dim newCollection As New SessionLists
      Return newCollection
    End Function

    Public Sub Refresh()
      Try
        Throw New ApplicationException("Exception Occured")
      Catch ex As Exception
        MessageBox.Show("Refresh session lists not implemented yet")
      End Try
      Return
    End Sub

    Public Function IsValidContainer(container As Object) As Boolean Implements Containers.IsValidContainer
      If container Is Nothing Then Return False
      If TypeOf (container) Is SessionList Then
        Return True
      Else
        Return False
      End If
    End Function

    Private Const _containerIdFieldName As String = "SessionListId"
    Public ReadOnly Property ContainerIdFieldName As String Implements Containers.ContainerIdFieldName
      Get
        Return _containerIdFieldName
      End Get
    End Property

    ''' <summary>
    ''' Returns the enum member's name, RecordId, so the id field name always tracks ColumnEnum.
    ''' </summary>
    Public ReadOnly Property IdFieldName As String Implements Membership.Containers.IdFieldName
      Get
        Return ColumnEnum.RecordId.ToString
      End Get
    End Property

    Private Const _tableName As String = "ME2SessionList"
    Public ReadOnly Property TableName As String Implements Membership.Containers.TableName
      Get
        Return _tableName
      End Get
    End Property

    Public Function LoadFromDataRow(dr As DataRow, dcs As DataColumnCollection) As Container Implements Membership.Containers.LoadFromDataRow
      If dr Is Nothing Then Return Nothing
      If dcs Is Nothing Then Return Nothing

      Dim recordId As Integer = 0
      Dim name As String = ""
      Dim number As Integer = 0
      Dim okToModify As Boolean = False
      Dim okToRemove As Boolean = False

      ' Columns with no matching name are ignored, and DBNull or non-numeric values keep the
      ' defaults of 0, empty text and False; a row without a usable RecordId therefore keeps 0,
      ' and Create returns Nothing.
      For Each dc As DataColumn In dcs
        For Each item As ColumnEnum In [Enum].GetValues(GetType(ColumnEnum))
          If item.ToString.Equals(dc.Caption, StringComparison.InvariantCultureIgnoreCase) Then
            Dim o As Object = dr(dc)
            If Not IsDBNull(o) Then
              Select Case item
                Case ColumnEnum.RecordId
                  If IsNumeric(o) Then recordId = CInt(o)
                Case ColumnEnum.Name
                  name = o.ToString
                Case ColumnEnum.Number
                  If IsNumeric(o) Then number = CInt(o)
                Case ColumnEnum.OkToModify
                  ' CBool throws on a value it cannot convert, such as non-boolean text, and
                  ' nothing in this method catches it, so the caller receives the exception.
                  okToModify = CBool(o)
                Case ColumnEnum.OkToRemove
                  okToRemove = CBool(o)
              End Select
            End If
          End If
        Next
      Next
      Return SessionList.Create(recordId, name, number, okToModify, okToRemove)
    End Function

  End Class
End Namespace
