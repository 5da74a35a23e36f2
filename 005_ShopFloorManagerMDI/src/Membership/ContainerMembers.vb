' Holds a list of Member objects tied to a Containers collection, a Members collection and one
' active container, all fixed when the list is created.
Namespace Membership
Public Class ContainerMembers
    Inherits System.Collections.Generic.List(Of Member)
    Private Sub New()

    End Sub

    Private Sub New( containers As Containers, members As Members, activeContainer as Container)
        Me.Containers = containers
        Me.Members = members
        Me.ActiveContainer = activeContainer
    End Sub


    ''' <summary>
    ''' Both constructors are private, so outside code can only build an instance here. Create
    ''' returns Nothing rather than throwing when either collection is Nothing or
    ''' containers.IsValidContainer rejects the container, so callers must check the result.
    ''' </summary>
    Public Shared Function Create(containers As Containers, members As Members, container As Container) As ContainerMembers

        If (containers Is Nothing) Then
            Return Nothing
        End If
        If (members Is Nothing) Then
            Return Nothing
        End If
        If (containers.IsValidContainer(container) = False) Then
            Return Nothing
        End If
        Return New ContainerMembers(containers, members, container)
    End Function

    Private _activeContainer As Container = Nothing
    ''' <summary>
    ''' These three references have private setters assigned only by the constructor, so they do not
    ''' change after creation.
    ''' </summary>
    Public Property ActiveContainer As Container
        Get
            Return _activeContainer
        End Get
        Private Set(value As Container)
            _activeContainer = value
        End Set
    End Property
    Private _containers As Containers = Nothing
    Public Property Containers As Containers
        Get
            Return _containers
        End Get
        Private Set(value As Containers)
            _containers = value
        End Set
    End Property
    Private _members As Members = Nothing
    Public Property Members As Members
        Get
            Return _members
        End Get
        Private Set(value As Members)
            _members = value
        End Set
    End Property


    Public Sub Refresh()

    End Sub
End Class
End Namespace
