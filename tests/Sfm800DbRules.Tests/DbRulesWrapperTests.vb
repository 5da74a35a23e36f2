''' <summary>
''' Checks how the rules wrapper sets up against the adapter. A full setup through TestClient signs
''' in and hands out a valid user profile. A setup with no client description fails with the generic
''' message and leaves UserProfile as Nothing. The three parse functions map numeric text to enum
''' members, or fall back to the adapter defaults. Each test disposes its wrapper with Using.
''' </summary>
Public Class DbRulesWrapperTests

    <Fact>
    Public Sub SetupSfmFactoryDLL_SignsInAndHandsOutTheUserProfile()
        Dim client As New TestClient()
        ' The Finally deletes the per-application folder even when setup or the assertion fails;
        ' the Using inside ends first, so the wrapper is disposed before its folder goes.
        Try
            Using wrapper As DbRulesWrapper = client.StartWrapper("operator")
                ' StartWrapper has already asserted Success, so this only checks that sign-in left
                ' a usable profile behind.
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
            ' The arguments match StartWrapper's except for the client description, which is
            ' Nothing here; that Nothing alone must cause the failure.
            Dim result = wrapper.SetupSfmFactoryDLL(Nothing, "operator", False, True, False, False, False, False, False, False, False, False, 7, False,
                DbRulesWrapper.ClientDbConnectionModeIdEnum.Permanent, DbRulesWrapper.ClientTestDbConnectionModeIdEnum.Disable,
                DbRulesWrapper.ClientDbLogCallstackModeIdEnum.OnErrors, description, False)
            Assert.Equal(DbRulesWrapper.SetupSfmFactoryDLLResult.Failure, result)
            Assert.Equal("Failed to setup SfmFactory DLL properly", description)
            ' No profile shows that sign-in never ran after the missing description was found.
            Assert.Null(wrapper.UserProfile)
        End Using
    End Sub

    ''' <summary>
    ''' Only numbers of defined members count; anything else takes the adapter's default.
    ''' </summary>
    <Theory>
    <InlineData("1", DbRulesWrapper.ClientDbConnectionModeIdEnum.SingleUse, DbRulesWrapper.ClientTestDbConnectionModeIdEnum.Enable, DbRulesWrapper.ClientDbLogCallstackModeIdEnum.OnPush)>
    <InlineData("OnPush", DbRulesWrapper.ClientDbConnectionModeIdEnum.Permanent, DbRulesWrapper.ClientTestDbConnectionModeIdEnum.Disable, DbRulesWrapper.ClientDbLogCallstackModeIdEnum.OnErrors)>
    <InlineData("7", DbRulesWrapper.ClientDbConnectionModeIdEnum.Permanent, DbRulesWrapper.ClientTestDbConnectionModeIdEnum.Disable, DbRulesWrapper.ClientDbLogCallstackModeIdEnum.OnErrors)>
    Public Sub ParseFunctions_ReadNumbersOrFallBackToTheAdapterDefault(ByVal text As String,
            ByVal connectionMode As DbRulesWrapper.ClientDbConnectionModeIdEnum,
            ByVal testConnectionMode As DbRulesWrapper.ClientTestDbConnectionModeIdEnum,
            ByVal callstackMode As DbRulesWrapper.ClientDbLogCallstackModeIdEnum)
        Using wrapper As DbRulesWrapper = DbRulesWrapper.Create(Nothing)
            ' "1" gives the second member of each enum (SingleUse, Enable, OnPush), so text is
            ' read by member number and not by name. "OnPush" and "7" both give Permanent, Disable
            ' and OnErrors, the values the adapter's default functions return.
            Assert.Equal(connectionMode, wrapper.ParseDbConnectionMode(text))
            Assert.Equal(testConnectionMode, wrapper.ParseTestDbConnectionMode(text))
            Assert.Equal(callstackMode, wrapper.ParseDbLogCallstackMode(text))
        End Using
    End Sub

End Class
