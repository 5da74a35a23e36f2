Public Class CreateIndexKeyQuery

    Private Property Text As String = ""

    Private Sub New()
        'disabled
    End Sub
    Private Sub New(ByVal strText As String)
        Me.Text = strText
    End Sub

    ''' <summary>
    ''' Jet gets the stored text unchanged: its archive table keeps the source name, in a file of
    ''' its own. SQL Server and MySQL get every occurrence of SourceTableName replaced by
    ''' TargetTableName(), the name with the threshold day (GetArchiveConnectionDetails), matched
    ''' case-sensitively and also inside longer names. Any other provider throws.
    ''' </summary>
    Public Function GetQueryText(ByVal acd As ChartParameters.ArchiveConnectionDetails) As String
        Select Case acd.ProviderId
            Case Sfm800DbStructure.DbConfiguration.EProvider.Jet40
                Return Me.Text
            Case Sfm800DbStructure.DbConfiguration.EProvider.SqlServerClient, Sfm800DbStructure.DbConfiguration.EProvider.MySqlClient
                Debug.Print(Me.Text)
                Dim strResult As String = Me.Text.Replace(acd.SourceTableName, acd.TargetTableName())
                Debug.Print(strResult)
                Return strResult
            Case Else

                Throw New InvalidOperationException("acd.ProviderId = " + acd.ToString() + " is not supported")

        End Select
    End Function

    ''' <summary>
    ''' The text is stored trimmed. Blank or whitespace-only text yields Nothing, which FromXml
    ''' skips.
    ''' </summary>
    Friend Shared Function Create(ByVal strText As String) As CreateIndexKeyQuery
        If strText.Trim.Length > 0 Then Return New CreateIndexKeyQuery(strText.Trim)
        Return Nothing
    End Function

End Class
