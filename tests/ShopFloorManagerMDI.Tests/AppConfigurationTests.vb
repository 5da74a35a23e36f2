''' <summary>
''' Checks how the launcher's settings file is read. WriteSettings builds a minimal valid ShopMDI
''' file with overrides for each test, and Read loads it into an AppConfiguration from a folder that
''' is deleted afterwards. Validity and version validity are separate: a bad field or a wrong root
''' clears IsValid, while an older Version clears only IsVersionValid.
''' </summary>
Public Class AppConfigurationTests

    ''' <summary>
    ''' A settings file as the launcher writes it; elements given as (name, value) replace or add to
    ''' the minimal valid set, and a value of Nothing leaves the element out.
    ''' </summary>
    Friend Shared Function WriteSettings(ByVal folder As String, ParamArray changes As String()) As String
        ' DbProviderId defaults to the number of the ToolsCommon provider.
        Dim values As New Dictionary(Of String, String) From {
            {"Version", "7.3.266"}, {"ShopFloorManagerVersion", "8.0.0"},
            {"PrimaryConnectionString", "Provider=SQLOLEDB;Data Source=db;Initial Catalog=Sfm800"},
            {"HistoryConnectionString", "Provider=SQLOLEDB;Data Source=db;Initial Catalog=Sfm800History"},
            {"DatabaseDataPath", folder}, {"WorkstationId", "1"}, {"UserId", "1"},
            {"DbProviderId", CInt(DbConfiguration.EProvider.DbProviderToolsCommon).ToString()}}
        ' The changes are read as name and value pairs, so ("UserId", "0") sets UserId to 0, and
        ' an odd count throws at changes(i + 1).
        For i As Integer = 0 To changes.Length - 1 Step 2
            values(changes(i)) = changes(i + 1)
        Next
        Dim root As New XElement("ShopMDI")
        For Each kv As KeyValuePair(Of String, String) In values
            ' A whitespace value is still written, as in the blank HistoryConnectionString case.
            If kv.Value IsNot Nothing Then root.Add(New XElement(kv.Key, kv.Value))
        Next
        Dim file As String = Path.Combine(folder, "mdi_settings.xml")
        root.Save(file)
        Return file
    End Function

    Private Shared Function Read(ParamArray changes As String()) As AppConfiguration
        WpfStandIn.Use()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "MdiTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Try
            ' The settings are read while the file exists, and the tests query the result after
            ' the folder is gone.
            Return New AppConfiguration(WriteSettings(folder, changes))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Function

    <Fact>
    Public Sub ValidFile_ServesItsSettings()
        ' The padded Version still counts as valid, TRUE is read as enabled, and the unreadable
        ' DaysToKeepLogs value x gives 7.
        Dim cfg As AppConfiguration = Read("Version", " 7.3.266 ", "Login", "operator", "CCILogEnabled", "TRUE", "DaysToKeepLogs", "x")
        Assert.True(cfg.IsValid)
        Assert.True(cfg.IsVersionValid)
        Assert.Equal("operator", cfg.LoginName)
        Assert.True(cfg.CCILogEnabled)
        Assert.Equal(7, cfg.DaysToKeepLogs)
        Assert.Equal("Provider=SQLOLEDB;Data Source=db;Initial Catalog=Sfm800", cfg.ConnectionString(DbConfiguration.EDbType.Sfm))
        Assert.Equal("Provider=SQLOLEDB;Data Source=db;Initial Catalog=Sfm800History", cfg.ConnectionString(DbConfiguration.EDbType.SourceAndData))
        ' The file holds only the Sfm and SourceAndData strings, so asking for Oee throws
        ' ArgumentOutOfRangeException.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() cfg.ConnectionString(DbConfiguration.EDbType.Oee))
    End Sub

    ''' <summary>
    ''' Each row breaks one field: a zero user id, a non-numeric workstation, provider 1, a missing
    ''' version, or a blank history string.
    ''' </summary>
    <Theory>
    <InlineData("UserId", "0")>
    <InlineData("WorkstationId", "one")>
    <InlineData("DbProviderId", "1")>
    <InlineData("ShopFloorManagerVersion", Nothing)>
    <InlineData("HistoryConnectionString", "  ")>
    Public Sub InvalidFile_IsNotValid(ByVal name As String, ByVal value As String)
        Assert.False(Read(name, value).IsValid)
    End Sub

    <Fact>
    Public Sub OtherRoot_ReadsNothing()
        WpfStandIn.Use()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "MdiTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Try
            Dim file As String = WriteSettings(folder)
            Dim doc As XDocument = XDocument.Load(file)
            ' Renaming the root to ShopChart is enough to make an otherwise valid file read as
            ' invalid.
            doc.Root.Name = "ShopChart"
            doc.Save(file)
            Assert.False(New AppConfiguration(file).IsValid)
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    ''' <summary>
    ''' 7.3.265 is one patch below the default 7.3.266.
    ''' </summary>
    <Theory>
    <InlineData("7.3.265")>
    Public Sub OldVersion_IsValidButNotVersionValid(ByVal version As String)
        Dim cfg As AppConfiguration = Read("Version", version)
        Assert.True(cfg.IsValid)
        Assert.False(cfg.IsVersionValid)
    End Sub
End Class
