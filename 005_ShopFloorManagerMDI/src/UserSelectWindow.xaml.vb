Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Chooses a user identifier from the users the handler has loaded.
''' </summary>
Partial Public Class UserSelectWindow
    Private Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal owner As Window, ByVal defaultSelection As User, ByVal handler As Users)
        InitializeComponent()
        Left = owner.Left + 25
        Top = owner.Top + 25
        For Each u As User In handler
            UserListBox.Items.Add(u)
            ' The default is preselected, so OK without touching the list returns it.
            If u.Equals(defaultSelection) Then
                UserListBox.SelectedItem = u
            End If
        Next
        UpdateButton()
    End Sub

    Private _isAccepted As Boolean = False
    ''' <summary>
    ''' Nothing after Cancel or a title-bar close.
    ''' </summary>
    Public ReadOnly Property SelectedUser As User
        Get
            If Not _isAccepted Then
                Return Nothing
            End If
            Return TryCast(UserListBox.SelectedItem, User)
        End Get
    End Property

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Hide leaves the selection readable by the caller after the dialog returns.
        _isAccepted = True
        Me.Hide()
    End Sub

    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        _isAccepted = False
        Me.Hide()
    End Sub

    Private Sub UpdateButton()
        OkButton.IsEnabled = (UserListBox.SelectedItem IsNot Nothing)
    End Sub

    Private Sub UserListBox_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles UserListBox.SelectionChanged
        UpdateButton()
    End Sub
End Class
