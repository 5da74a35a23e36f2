Public Class DbRulesWrapperTests

    <Fact>
    Public Sub SetupSfmFactoryDLL_SignsInAndHandsOutTheUserProfile()
        Dim client As New TestClient()
        Try
            Using wrapper As DbRulesWrapper = client.StartWrapper("operator")
                Assert.True(wrapper.UserProfile.IsValid)
            End Using
        Finally
            client.RemoveFolder()
        End Try
    End Sub

    <Fact>
    Public Sub SetupSfmFactoryDLL_WithoutClientInfo_FailsBeforeAnyStep()
        Using wrapper As DbRulesWrapper = DbRulesWrapper.Create(Nothing)
            Dim description As String = ""
            Dim result = wrapper.SetupSfmFactoryDLL(Nothing, "operator", False, True, False, False, False, False, False, False, False, False, 7, False,
                DbRulesWrapper.ClientDbConnectionModeIdEnum.Permanent, DbRulesWrapper.ClientTestDbConnectionModeIdEnum.Disable,
                DbRulesWrapper.ClientDbLogCallstackModeIdEnum.OnErrors, description, False)
            Assert.Equal(DbRulesWrapper.SetupSfmFactoryDLLResult.Failure, result)
            Assert.Equal("Failed to setup SfmFactory DLL properly", description)
            Assert.Null(wrapper.UserProfile)
        End Using
    End Sub

    ''' <summary>
    ''' Only numbers of defined members count; anything else takes the adapter's default.
    ''' </summary>
    <Theory>
    <InlineData("1", DbRulesWrapper.ClientDbConnectionModeIdEnum.SingleUse, DbRulesWrapper.ClientTestDbConnectionModeIdEnum.Enable, DbRulesWrapper.ClientDbLogCallstackModeIdEnum.OnPush)>
    <InlineData("0", DbRulesWrapper.ClientDbConnectionModeIdEnum.Permanent, DbRulesWrapper.ClientTestDbConnectionModeIdEnum.Disable, DbRulesWrapper.ClientDbLogCallstackModeIdEnum.OnErrors)>
    <InlineData("OnPush", DbRulesWrapper.ClientDbConnectionModeIdEnum.Permanent, DbRulesWrapper.ClientTestDbConnectionModeIdEnum.Disable, DbRulesWrapper.ClientDbLogCallstackModeIdEnum.OnErrors)>
    <InlineData("7", DbRulesWrapper.ClientDbConnectionModeIdEnum.Permanent, DbRulesWrapper.ClientTestDbConnectionModeIdEnum.Disable, DbRulesWrapper.ClientDbLogCallstackModeIdEnum.OnErrors)>
    Public Sub ParseFunctions_ReadNumbersOrFallBackToTheAdapterDefault(ByVal text As String,
            ByVal connectionMode As DbRulesWrapper.ClientDbConnectionModeIdEnum,
            ByVal testConnectionMode As DbRulesWrapper.ClientTestDbConnectionModeIdEnum,
            ByVal callstackMode As DbRulesWrapper.ClientDbLogCallstackModeIdEnum)
        Using wrapper As DbRulesWrapper = DbRulesWrapper.Create(Nothing)
            Assert.Equal(connectionMode, wrapper.ParseDbConnectionMode(text))
            Assert.Equal(testConnectionMode, wrapper.ParseTestDbConnectionMode(text))
            Assert.Equal(callstackMode, wrapper.ParseDbLogCallstackMode(text))
        End Using
    End Sub

    ''' <summary>
    ''' What the main program saves survives a restart; the cycle time is saved as a whole number of
    ''' seconds and read back as a Double.
    ''' </summary>
    <Fact>
    Public Sub UserProfile_EntriesSurviveARestart()
        Dim client As New TestClient()
        Const section As String = "MDI:Machine:7:DataItem:12"
        Try
            Using wrapper As DbRulesWrapper = client.StartWrapper("operator")
                wrapper.UserProfile.SaveEntryInteger(section, "CycleTime", 120)
                wrapper.UserProfile.SaveEntryString(section, "JobNumber", "J-42")
                wrapper.UserProfile.SaveEntryInteger(section, "DataItemId", 12)
                wrapper.UserProfile.DeleteEntry(section, "DataItemId")
            End Using
            Using wrapper As DbRulesWrapper = client.StartWrapper("operator")
                Assert.Equal(120.0, wrapper.UserProfile.GetEntryDouble(section, "CycleTime", 3600.0))
                Assert.Equal("J-42", wrapper.UserProfile.GetEntryString(section, "JobNumber", ""))
                Assert.Equal(-1, wrapper.UserProfile.GetEntryInteger(section, "DataItemId", -1))
                Assert.Equal(-1, wrapper.UserProfile.GetEntryInteger("MDI:Base", "CycleTime", -1))
            End Using
            Using wrapper As DbRulesWrapper = client.StartWrapper("other")
                Assert.Equal(3600.0, wrapper.UserProfile.GetEntryDouble(section, "CycleTime", 3600.0))
            End Using
        Finally
            client.RemoveFolder()
        End Try
    End Sub

    ''' <summary>
    ''' The main program logs "begin" with DEBUG and "end" without a level; what lies between is
    ''' indented one level.
    ''' </summary>
    <Fact>
    Public Sub LogMessage_NestsBetweenBeginAndEnd()
        Dim client As New TestClient()
        Try
            Using wrapper As DbRulesWrapper = client.StartWrapper("operator")
                wrapper.LogMessage("Click: begin", DbRulesWrapper.EMessageLevel.DEBUG)
                wrapper.LogMessage("failure", DbRulesWrapper.EMessageLevel.ERROR)
                wrapper.LogMessage("Click: end")
                wrapper.LogMessage("after")
            End Using
            Dim logFile As String = Directory.GetFiles(Path.Combine(TestClient.AdapterFolder(client.AppName), "Logs")).Single()
            Dim messages = File.ReadAllLines(logFile).Select(Function(l) l.Substring(24)).ToArray()
            Assert.Equal({"Click: begin", "  failure", "Click: end", "after"}, messages)
        Finally
            client.RemoveFolder()
        End Try
    End Sub

End Class
