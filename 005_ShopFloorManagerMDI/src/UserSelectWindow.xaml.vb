''' <summary>
''' Chooses the user an event is for, as DataItemSelectWindow chooses a data item.
''' </summary>
Public Partial Class UserSelectWindow
    Inherits Window

    Private Sub New()
        InitializeComponent()
    End Sub
    Public Sub New(ByVal owner As Window, ByVal defaultSelection As User, ByVal users As Users)
        InitializeComponent()
        If owner IsNot Nothing Then
            ' The window sits 25 units right of and below the owner's top-left corner. With no
            ' owner, WPF's default start position applies.
            Left = owner.Left + 25
            Top = owner.Top + 25
        End If
        ' These are only stored here. The list box is filled in the Loaded handler.
        Me.DefaultSelection = defaultSelection
        Me.Users = users
    End Sub

    Private Property DefaultSelection As User = Nothing
    Private Property Users As Users = Nothing
    Private Property IsAccepted As Boolean = False

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Me.IsAccepted = True
        ' Hide, rather than Close, keeps UserListBox readable by SelectedUser after ShowDialog
        ' returns; the caller closes the window afterwards.
        Me.Hide()
    End Sub

    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Me.IsAccepted = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Cancel, or OK with nothing selected, gives the default back.
    ''' </summary>
    Public ReadOnly Property SelectedUser As User
        Get
            Dim result As User = Nothing
            If Me.IsAccepted Then
                result = TryCast(Me.UserListBox.SelectedItem, User)
            End If
            ' Cancel, or OK with no User selected, falls back to DefaultSelection, which is itself
            ' Nothing if none was given.
            If result Is Nothing Then
                result = Me.DefaultSelection
            End If
            Return result
        End Get
    End Property

    Private Sub UserSelectWindow_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        UserListBox.Focus()
        With Me.UserListBox
            .Items.Clear()
            If Me.Users IsNot Nothing Then
                ' This reloads the Users object that was passed in, clearing and refilling both
                ' the list and ById. If the read fails, the list stays empty and only the default
                ' can be returned.
                Me.Users.Refresh()
                For Each u As User In Me.Users
                    .Items.Add(u)
                    ' Refresh has just built new User objects, so the default is selected only if
                    ' Equals, as User inherits it, finds the two equal.
                    If u.Equals(Me.DefaultSelection) Then
                        .SelectedItem = u
                    End If
                Next
            End If
        End With
    End Sub
End Class
