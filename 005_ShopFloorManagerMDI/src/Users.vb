Imports Sfm800ToolsCommon
Imports ShopFloorManagerMDI.MachineEvent

''' <summary>
''' The active users, read through 004's SfUsers, with an index by id. As an identifier handler
''' it lets the operator pick the user an event is for (UserSelectWindow).
''' </summary>
Public Class Users
    Inherits List(Of User)
    Implements IdentifierHandlerInterface

    Public Class UsersById
        Inherits Dictionary(Of Integer, User)
    End Class

    Private Sub New()
    End Sub

    Public Shared Function Create() As Users
        Dim result As New Users
        result.Refresh()
        Return result
    End Function

    Private _byId As New UsersById
    Public ReadOnly Property ById As UsersById
        Get
            Return _byId
        End Get
    End Property

    ''' <summary>
    ''' Reloads both stores from the database. As in SfUsers, a failed read leaves them empty.
    ''' </summary>
    Public Sub Refresh()
        Clear()
        ById.Clear()
        Try
            For Each u As SfUser In SfUsers.Create()
                Dim curr As New User(u)
                Add(curr)
                ById.Add(curr.UserId, curr)
            Next
        Catch ex As Exception
            Clear()
            ById.Clear()
        End Try
    End Sub

#Region "IdentifierHandlerInterface"
    Public ReadOnly Property SelectButtonCaption As String Implements IdentifierHandlerInterface.SelectButtonCaption
        Get
            Return My.Resources.SelectIdentifierButtonCaptionUser
        End Get
    End Property
    Public ReadOnly Property SelectButtonTooltip As String Implements IdentifierHandlerInterface.SelectButtonTooltip
        Get
            Return My.Resources.SelectIdentifierButtonTooltipUser
        End Get
    End Property
    ''' <summary>
    ''' The same rows SfUsers reads: active users (Status 0) in name order.
    ''' </summary>
    Public Function SqlQueryText() As String Implements IdentifierHandlerInterface.SqlQueryText
        Return String.Format("SELECT * FROM [UsersCCI] WHERE [Status] = {0} ORDER BY [UserName];", SfUser.StatusEnum.Active.ToString("D"))
    End Function
    Public Function SelectIdentifierObject(ByVal owner As System.Windows.Window, ByVal defaultObject As IdentifierObjectInterface, ByVal oMachine As MachineTool) As IdentifierObjectInterface Implements IdentifierHandlerInterface.SelectIdentifierObject
        Dim dlg As New UserSelectWindow(owner, TryCast(defaultObject, User), Me)
        dlg.ShowDialog()
        Dim result As User = dlg.SelectedUser
        dlg.Close()
        Return result
    End Function
#End Region
End Class
