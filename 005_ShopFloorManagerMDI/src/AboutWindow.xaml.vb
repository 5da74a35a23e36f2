''' <summary>
''' Help > About: the program's name, version and assembly information.
''' </summary>
Public Class AboutWindow

    Private Sub AboutWindow_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        With GlobalData.MyRoot.Info
            Me.Title = String.Format(My.Resources.AboutBoxTitle, .Title)
            Me.productBlock.Text = .ProductName
            Me.versionBlock.Text = String.Format(My.Resources.Version, .Version)
            Me.copyrightBlock.Text = .Copyright
            Me.companyBlock.Text = .CompanyName
            Me.descriptionBlock.Text = .Description
        End With
    End Sub

    ''' <summary>
    ''' The OK button only closes the window.
    ''' </summary>
    Private Sub okButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.Close()
    End Sub
End Class
