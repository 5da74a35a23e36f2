Imports Sfm800ToolsCommon

''' <summary>
''' Lists recorded sessions in the List layout of their data item, for EditSelectedSessionWindow.
''' </summary>
Partial Public Class SessionSelectWindow
    Private Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal owner As Window, ByVal sessions As SessionHistoryItems)
        InitializeComponent()
        Me.Owner = owner
        WindowStartupLocation = Windows.WindowStartupLocation.CenterOwner

        Dim gv As New GridView()
        gv.AllowsColumnReorder = False
        For Each dfn As MEvSessionHistoryListViewData.ColumnDefinition In sessions.Factory.GetRecordColumnDefintions(MEvSessionHistoryListViewData.ColumnDefinitions.TypeId.List).Items
            Dim gvc As New GridViewColumn()
            gvc.Header = dfn.Header
            gvc.Width = Double.NaN
            gvc.DisplayMemberBinding = New Binding(dfn.BindingSource)
            gv.Columns.Add(gvc)
        Next
        SessionListView.View = gv
        SessionListView.ItemsSource = sessions
        UpdateButton()
    End Sub

    Private _isAccepted As Boolean = False
    ''' <summary>
    ''' Nothing after Cancel, a title-bar close, or OK with no row selected.
    ''' </summary>
    Public ReadOnly Property SelectedSession As MEvSessionHistoryItem
        Get
            If Not _isAccepted Then
                Return Nothing
            End If
            Return TryCast(SessionListView.SelectedItem, MEvSessionHistoryItem)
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
        OkButton.IsEnabled = (SessionListView.SelectedItem IsNot Nothing)
    End Sub

    Private Sub SessionListView_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles SessionListView.SelectionChanged
        UpdateButton()
    End Sub
End Class
