Public Class RemoteRequestCommandCommonTests

    ''' <summary>
    ''' Free text goes between event separators ("/" unless the database says otherwise); text
    ''' without one passes unchanged (EventDataTests replaces one).
    ''' </summary>
    <Theory>
    <InlineData("no separator", "no separator")>
    Public Sub ReplaceArgumentSeparators_KeepsTextInOneArgument(ByVal text As String, ByVal expected As String)
        WpfStandIn.Use()
        Dim common As RemoteRequestCommandCommon = RemoteRequestCommandCommon.Create(New MachineTool(26, "Mill", True, False))
        Assert.Equal(expected, common.ReplaceArgumentSeparators(text))
    End Sub
End Class
