' Shows a list box of data items, preselects the default one, and reports which item was chosen.
' The constructor stores the default and the collection. Loading refreshes the collection and
' fills the list. OK and Cancel set IsAccepted and hide the window. Afterwards, SelectedDataItem
' returns either the accepted selection or the collection's item that equals the default.
Imports System.Windows
Imports System.Windows.Controls

Namespace MachineEvent
Public Partial Class DataItemSelectWindow
    Inherits Window
#Region "Construction"
    Private Sub New()
        InitializeComponent()
    End Sub
    Public Sub New(ByVal mw As MainWindow, ByVal defaultSelection As DataItem, ByVal dataItems As DataItems)
        InitializeComponent()
        Left = mw.Left + 25
        Top = mw.Top + 25
        Me.DefaultSelection = defaultSelection
        Me.DataItems = dataItems
    End Sub
#End Region

    Private Property DefaultSelection As DataItem = Nothing
    Private Property DataItems As DataItems = Nothing

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Me.IsAccepted = True
        Me.Hide()
    End Sub

    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Me.IsAccepted = False
        Me.Hide()
    End Sub

    Public ReadOnly Property SelectedDataItem As DataItem
        Get
            ' The fallback to the default covers both a cancel and an accept with nothing
            ' selected.
            If Me.IsAccepted Then
                Dim result As DataItem = TryCast(Me.DataItemListBox.SelectedItem, DataItem)
                If result Is Nothing Then
                    Return SelectDefault()
                Else
                    Return result
                End If
            Else
                Return SelectDefault()
            End If
        End Get
    End Property

    Private Function SelectDefault() As DataItem
        If DefaultSelection Is Nothing Then
            Return Nothing
        End If
        If DataItems Is Nothing Then
            Return Nothing
        End If
        ' The method returns the collection's own instance that equals the default, not the
        ' default object itself. It returns Nothing if no member matches.
        For Each n As DataItem In Me.DataItems
            If DefaultSelection.Equals(n) Then
                Return n
            End If
        Next
        Return Nothing
    End Function

    Private Property IsAccepted As Boolean = False

    Private Sub DataItemSelectWindow_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        DataItemListBox.Focus()
        With Me.DataItemListBox
            ' The list is cleared before refilling. The collection is refreshed first, so it shows
            ' current items on every load.
            .Items.Clear()
            If Me.DataItems IsNot Nothing Then
                Me.DataItems.Refresh()
                For Each n As DataItem In Me.DataItems
                    .Items.Add(n)
                    ' If several items equal the default, the last match stays selected.
                    If n.Equals(Me.DefaultSelection) Then
                        .SelectedItem = n
                    End If
                Next
            End If
        End With
    End Sub
End Class
End Namespace
