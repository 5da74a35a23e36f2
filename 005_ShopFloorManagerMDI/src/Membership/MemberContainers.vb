' Holds the containers that one member belongs to, as read from a database link table. Create
' checks its inputs and returns Nothing instead of throwing; the private constructor only stores
' the collections, the member and the subtype, so the list stays empty until Refresh is called.
' Refresh clears the list and runs a subquery that selects container rows whose id appears in the
' link table rows for the active member. Each row becomes a Container through
' Containers.LoadFromDataRow. The link table name joins the containers table name, the members
' table name and the subtype suffix.
Imports Sfm800DbStructure
Imports Sfm800DbRules
Imports System.Diagnostics
Imports System.Data.OleDb
Imports System.Windows

Namespace Membership
  Public Class MemberContainers
    Inherits List(Of Container)
    Private Sub New()
    End Sub
    Private Sub New(containers As Containers, members As Members, activeMember As Member, subtypeId As Membership.SubtypeIdEnum)
      Me.Containers = containers
      Me.Members = members
      Me.ActiveMember = activeMember
      Me.SubtypeId = subtypeId
    End Sub
    ''' <summary>
    ''' Returns Nothing when either collection is missing or Members.IsValidMember rejects the
    ''' member, so callers must check the result before using it.
    ''' </summary>
    Public Shared Function Create(containers As Containers, members As Members, member As Member, subTypeId As Membership.SubtypeIdEnum) As MemberContainers
      If containers Is Nothing Then
        Return Nothing
      End If
      If members Is Nothing Then
        Return Nothing
      End If
      If Not members.IsValidMember(member) Then
        Return Nothing
      End If
      Return New MemberContainers(containers, members, member, subTypeId)
    End Function
    Private _activeMember As Member = Nothing
    Public Property ActiveMember() As Member
      Get
        Return _activeMember
      End Get
      Private Set(value As Member)
        _activeMember = value
      End Set
    End Property
    Private _containers As Containers = Nothing
    Public Property Containers() As Containers
      Get
        Return _containers
      End Get
      Private Set(value As Containers)
        _containers = value
      End Set
    End Property
    Private _members As Members = Nothing
    Public Property Members() As Members
      Get
        Return _members
      End Get
      Private Set(value As Members)
        _members = value
      End Set
    End Property
    Public Sub Refresh()
      'Requery the database to refresh the list of containers for the member
      Clear()

      ' The connection string comes from the global configuration; the adapter's Fill opens and
      ' closes the connection itself.
      Using connection As New OleDbConnection(GlobalData.MyRoot.Configuration.DbConfig.ConnectionString())
        Try
          ' Worked example: containers table C with id field Id and container-id field CId,
          ' members table M with member-id field MId, subtype Identifier and member id 7 give
          ' SELECT * FROM [C] WHERE [Id] IN (SELECT [CId] FROM [CMIdentifier] WHERE [MId] = 7).
          ' The member id is inserted without quotes.
          Dim sql As String = "SELECT * FROM [{0}] WHERE [{1}] IN (SELECT [{2}] FROM [{3}] WHERE [{4}] = {5})"
          Dim selectSql As String = String.Format(sql,
          Me.Containers.TableName,
          Me.Containers.IdFieldName,
          Me.Containers.ContainerIdFieldName,
          Me.TableName,
          Members.MemberIdFieldName,
          ActiveMember.Id)
          Debug.Print(selectSql)

          Using da As New OleDbDataAdapter(selectSql, connection)
            Using ds As New DataSet
              Try
                da.Fill(ds)

                ' When Fill yields no table, the method leaves with the list still cleared.
                If ds.Tables.Count = 0 Then Exit Sub

                Dim table As DataTable = ds.Tables(0)
                For Each row As DataRow In table.Rows
                  Dim container As Container = Containers.LoadFromDataRow(row, table.Columns)
                  ' Rows that LoadFromDataRow returns Nothing for are skipped silently.
                  If Not container Is Nothing Then
                    Me.Add(container)
                  End If
                Next
              Catch ex As Exception
                ' If loading fails partway, the error is shown and the containers added before the
                ' failure stay in the list.
                MessageBox.Show(ex.ToString())
              End Try
            End Using
          End Using
        Catch ex As Exception
          MessageBox.Show(ex.ToString())
        End Try
      End Using

    End Sub
    Public ReadOnly Property TableName() As String
      Get
        ' With containers table C and members table M, subtype None gives "CM" and subtype
        ' ItemData gives "CMItemData".
        Return String.Format("{0}{1}{2}", Containers.TableName(), Members.TableName(), SubtypeName())
      End Get
    End Property
    Private _subtypeId As Membership.SubtypeIdEnum
    Public Property SubtypeId() As Membership.SubtypeIdEnum
      Get
        Return _subtypeId
      End Get
      Private Set(value As Membership.SubtypeIdEnum)
        _subtypeId = value
      End Set
    End Property

    Public Function SubtypeName() As String
      Return Membership.SubtypeTablenameExtension(SubtypeId)
    End Function

  End Class

End Namespace
