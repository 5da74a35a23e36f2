Public Class EventDataTests

    ''' <summary>
    ''' A submitted event is one line for the machine's data file, named by the event time, and a
    ''' signal file in the shared signal folder that starts with the machine id in hex.
    ''' </summary>
    <Fact>
    Public Sub SubmittedEvent_BuildsTheDataLineAndBothFileNames()
        WpfStandIn.Use()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "MdiTests_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Try
            WpfStandIn.Configure(New AppConfiguration(AppConfigurationTests.WriteSettings(folder)))
            Dim mt As New MachineTool(26, "Mill", True, False)
            ' The commands as RemoteRequestCommands.Refresh makes them before it reads the database
            ' (which has no OleDb here); the first Refresh also starts its 300 s pause.
            Dim commands As RemoteRequestCommands = mt.RemoteRequestCommands
            Try
                commands.Refresh()
            Catch ex As NotImplementedException
            End Try
            For Each id As RemoteRequestCommand.CommandIdEnum In [Enum].GetValues(GetType(RemoteRequestCommand.CommandIdEnum))
                Dim c As RemoteRequestCommand = RemoteRequestCommand.CreateDefault(id, commands.CommandCommon, mt.Id)
                commands.Add(c)
                commands.ById.Add(c.CommandId, c)
            Next

            Dim di As New DataItem(7, "Setup", 3, "SETUP", MdiValue.ValueTypeIdEnum.Generic,
                                   True, "Note", IdentifierObjectInterface.TypeIdEnum.Text, DataItem.DataItemTypeIdEnum.Singleton,
                                   False, False, IdentifierObjectInterface.ModeIdEnum.Id,
                                   True, DataItem.ItemDataTypeIdEnum.IntegerValue, "Parts", DataItem.UtilizationRoleIdEnum.Information,
                                   False, "", False, 3600, "CYCLETIME=")
            Dim ev As New EventData
            ev.MachineTool = mt
            ev.DataItem = di
            ev.IdentifierText = "A/B"
            ev.ItemData = 12
            Dim eventTime As New Date(2024, 3, 5, 14, 7, 9, 250)

            Assert.Equal("( MDI, EVT SETUP/A-B/12/20240305 140709)", ev.toString(EventData.ToStringFormatEnum.Submit, eventTime))
            Dim mdiData As String = Path.Combine(folder, "Status", "MdiData")
            Assert.Equal(Path.Combine(mdiData, "1A", "20240305_140709_250_0.sfmdid"), mt.MdiDataOutputFileName(eventTime))
            Assert.Equal(Path.Combine(mdiData, "signal", "1A.20240305_140709_250_1.sfmdis"), mt.MdiDataSignalFileName(eventTime))
            Assert.True(Directory.Exists(Path.Combine(mdiData, "1A")))

            ' The job number of an Open has its separators replaced, as the other typed texts.
            Dim si As New DataItem(8, "Production", 4, "PROD", MdiValue.ValueTypeIdEnum.Session,
                                   False, "", IdentifierObjectInterface.TypeIdEnum.Text, DataItem.DataItemTypeIdEnum.Singleton,
                                   False, False, IdentifierObjectInterface.ModeIdEnum.Id,
                                   False, DataItem.ItemDataTypeIdEnum.IntegerValue, "", DataItem.UtilizationRoleIdEnum.Production,
                                   True, "", False, 0, "")
            Dim open As New EventData
            open.MachineTool = mt
            open.DataItem = si
            open.SessionValue = SessionValue.Create(1, 1, 1, "Start", SessionValue.RoleEnum.Open, "OPEN", True, False, ValueBase.ValueDataTypeIdEnum.Text, "", False)
            open.JobNumber = "J/1"
            Assert.Equal("( MDI, EVT PROD/OPEN/J-1/20240305 140709)", open.toString(EventData.ToStringFormatEnum.Submit, eventTime))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub
End Class
