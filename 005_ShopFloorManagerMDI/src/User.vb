Imports Sfm800ToolsCommon
Imports ShopFloorManagerMDI.MachineEvent

''' <summary>
''' One active user (004's SfUser), usable as the identifier of an event.
''' </summary>
Public Class User
    Inherits SfUser
    Implements IdentifierObjectInterface

    ''' <summary>
    ''' Every field of u is passed on to the SfUser constructor, so u must not be Nothing, and the
    ''' new User is a separate object built from those values.
    ''' </summary>
    Public Sub New(ByVal u As SfUser)
        MyBase.New(u.UserId, u.UserName, u.CodedPassword, u.NewStylePassword, u.RequestDncSession,
                   u.RequestPacketSession, u.Status, u.ShareLayout, u.EntityId)
    End Sub

#Region "IdentifierObjectInterface"
    ''' <summary>
    ''' Every User returns the same Users list held in GlobalData.MyData, whose
    ''' SelectIdentifierObject opens UserSelectWindow to pick among the active users.
    ''' </summary>
    Public ReadOnly Property Handler As IdentifierHandlerInterface Implements IdentifierObjectInterface.Handler
        Get
            Return GlobalData.MyData.Users
        End Get
    End Property
    Public ReadOnly Property Self As IdentifierObjectInterface Implements IdentifierObjectInterface.Self
        Get
            Return Me
        End Get
    End Property
    Public ReadOnly Property TypeId As IdentifierObjectInterface.TypeIdEnum Implements IdentifierObjectInterface.TypeId
        Get
            ' This is the value User (2) that is stored in the IdentifierObjectTypeId column for
            ' events identified by a user.
            Return IdentifierObjectInterface.TypeIdEnum.User
        End Get
    End Property
    ''' <summary>
    ''' Only the Id mode is supported, as for NcFile.
    ''' </summary>
    Public Overloads Function ToString(ByVal modeId As IdentifierObjectInterface.ModeIdEnum) As String Implements IdentifierObjectInterface.ToString
        ' In Id mode, user 7 gives "7". ModeIdEnum declares only Id, so the Else branch is reached
        ' only when a number outside the enum is cast to it, and that throws an
        ' ApplicationException.
        Select Case modeId
            Case IdentifierObjectInterface.ModeIdEnum.Id
                Return UserId.ToString()
            Case Else
                Throw New ApplicationException(String.Format("User does not support identifier mode {0}", modeId.ToString()))
        End Select
    End Function
#End Region
End Class
