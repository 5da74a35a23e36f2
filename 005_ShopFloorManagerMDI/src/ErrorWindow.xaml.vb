' Displays why the program is not ready to run, titled with the product name, and ends the
' application when the user presses OK.
Imports ShopFloorManagerMDI.GlobalData


Public Class ErrorWindow


    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)

        Me.Close()
        ' Ends the whole application, not just this window.
        System.Windows.Application.Current.Shutdown()
    End Sub

    Private Sub ErrorWindow_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        Me.Title = MyRoot.Info.ProductName
        Me.messageBlock.Text = MyRoot.NotReadyToRunReason

    End Sub
End Class
