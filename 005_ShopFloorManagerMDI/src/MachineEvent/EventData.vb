' Holds one machine-event selection and turns it into a remote request command text, saves it to
' the user profile and restores it from there. The selection is a machine tool, one of its data
' items, and whichever identifier, item data, session or state value, value data, job number and
' cycle time that data item calls for. The MachineTool setter clears DataItem, and the DataItem
' setter clears every detail, so callers must set them in that order: machine, then data item,
' then details. toString reads the current selection together with the machine tool's remote
' request command descriptions to build the command. The profile methods store entries under
' section names nested by machine id and data item id, so MachineTool and DataItem must be set
' before any detail is saved or read back.
Imports Setup.DataObjects.Sfm800Database.ShopFloorConnect
Imports System.Text

Namespace MachineEvent
    Public Class EventData
        ''' <summary>
        ''' Used both as the first part of every profile section name and as the argument after the
        ''' command source text, so changing it moves stored profile entries and also alters the
        ''' built command.
        ''' </summary>
        Private Const _strcSectionPrefix As String = "MDI"
        Private Const _strcSectionDelimiter As String = ":"
        ''' <summary>
        ''' Cycle times are saved in the profile as whole minutes multiplied by this, i.e. in
        ''' seconds.
        ''' </summary>
        Private Const SecondsPerMinute As Integer = 60

        Private _dataItem As DataItem = Nothing
        Private _identifierObject As IdentifierObjectInterface = Nothing
        Private _identifierText As String = ""
        ''' <summary>
        ''' Holds a Double, Integer or String to match the data item's item data type; Nothing and
        ''' DBNull both render as an empty field in the command.
        ''' </summary>
        Private _itemData As Object = Nothing
        Private _loggedInUserName As String = ""
        Private _loggedInWorkstationName As String = ""
        Private _machineTool As MachineTool = Nothing
        Private _sessionValue As SessionValue = Nothing
        Private _stateValue As StateValue = Nothing
        ''' <summary>
        ''' Same typing rule as ItemData, but it follows the data type of the selected session or
        ''' state value instead.
        ''' </summary>
        Private _valueData As Object = Nothing
        Private _jobNumber As String = ""
        Private _cycleTime As TimeSpan = TimeSpan.Zero

        Public Property DataItem() As DataItem
            Get
                Return _dataItem
            End Get
            Set(ByVal value As DataItem)
                ' Every detail depends on the data item, so switching data items wipes all of them
                ' first; a caller that sets a detail before DataItem loses it.
                Me.IdentifierObject = Nothing
                Me.IdentifierText = ""
                Me.ItemData = Nothing
                Me.StateValue = Nothing
                Me.SessionValue = Nothing
                Me.ValueData = Nothing
                Me.JobNumber = ""
                Me.CycleTime = TimeSpan.Zero

                _dataItem = value
            End Set
        End Property

        Public Property IdentifierObject() As IdentifierObjectInterface
            Get
                Return _identifierObject
            End Get
            Set(ByVal value As IdentifierObjectInterface)
                _identifierObject = value
            End Set
        End Property

        Public Property IdentifierText() As String
            Get
                Return _identifierText
            End Get
            Set(ByVal value As String)
                _identifierText = value
            End Set
        End Property

        Public Property ItemData() As Object
            Get
                Return _itemData
            End Get
            Set(ByVal value As Object)
                _itemData = value
            End Set
        End Property

        Public Property LoggedInUserName() As String
            Get
                Return _loggedInUserName
            End Get
            Set(ByVal value As String)
                _loggedInUserName = value
            End Set
        End Property

        Public Property LoggedInWorkstationName() As String
            Get
                Return _loggedInWorkstationName
            End Get
            Set(ByVal value As String)
                _loggedInWorkstationName = value
            End Set
        End Property

        Public Property MachineTool() As MachineTool
            Get
                Return _machineTool
            End Get
            Set(ByVal value As MachineTool)
                ' Assigning Nothing runs the DataItem setter, so a newly chosen machine starts
                ' with no data item and no details.
                Me.DataItem = Nothing
                _machineTool = value
            End Set
        End Property

        Public Property SessionValue() As SessionValue
            Get
                Return _sessionValue
            End Get
            Set(ByVal value As SessionValue)
                _sessionValue = value
            End Set
        End Property

        Public Property StateValue() As StateValue
            Get
                Return _stateValue
            End Get
            Set(ByVal value As StateValue)
                _stateValue = value
            End Set
        End Property

        Public Property ValueData() As Object
            Get
                Return _valueData
            End Get
            Set(ByVal value As Object)
                _valueData = value
            End Set
        End Property

        Public Property JobNumber() As String
            Get
                Return _jobNumber
            End Get
            Set(ByVal value As String)
                _jobNumber = value
            End Set
        End Property

        Public Property CycleTime() As TimeSpan
            Get
                Return _cycleTime
            End Get
            Set(ByVal value As TimeSpan)
                _cycleTime = value
            End Set
        End Property

        Private Function CycleTimeToMinutes() As Integer
            ' Rounds the cycle time up to whole minutes: 90 seconds is 1.5 minutes, Floor gives 1,
            ' and 1 < 1.5 so the result is 2; exactly 120 seconds stays 2; zero gives 0.
            Dim Minutes As Integer = Math.Floor(Me.CycleTime.TotalMinutes)
            If (Minutes < Me.CycleTime.TotalMinutes) Then
                Minutes += 1
            End If
            Return Minutes
        End Function

        ''' <summary>
        ''' The plain string form is the Submit layout stamped with the current local time.
        ''' </summary>
        Public Overrides Function toString() As String
            Return (Me.toString(ToStringFormatEnum.Submit, Now))
        End Function

        ''' <summary>
        ''' Removes the event argument separator characters from the text box, so typed input cannot
        ''' open an extra field, and beeps when it does. Returns True only when the text changed.
        ''' Returns False without touching the box when there is no box, no machine tool, remote
        ''' requests are disabled or there is no command set.
        ''' </summary>
        Public Function StripDelimiters(ByVal tb As System.Windows.Controls.TextBox) As Boolean
            Dim isChanged As Boolean = False

            If (tb Is Nothing) Then
                Return (False)
            End If

            Dim mt As MachineTool = Me.MachineTool
            If (mt Is Nothing) Then
                Return (False)
            End If

            If (mt.IsRemoteRequestCommandEnabled = False) Then
                Return (False)
            End If

            Dim commands As RemoteRequestCommands = mt.RemoteRequestCommands
            If (commands Is Nothing) Then
                Return (False)
            End If

            commands.Refresh()
            Dim commonDesc As RemoteRequestCommandCommon = commands.CommandCommon

            If (tb.Text.Contains(commonDesc.ArgumentSeparatorEvent)) Then
                ' Split treats each character of the separator as its own delimiter. A
                ' multi-character separator therefore has each of its characters removed wherever
                ' they appear, not only where the whole sequence appears.
                Dim sText As String = String.Join("", (tb.Text.Split(commonDesc.ArgumentSeparatorEvent.ToCharArray)))
                isChanged = (sText.Equals(tb.Text, StringComparison.InvariantCultureIgnoreCase) = False)
                If (isChanged) Then
                    Beep()
                    ' The caret keeps its old index unless the shorter text no longer reaches it:
                    ' index 6 in text cut to 5 characters moves the caret to 5, the end.
                    Dim iPos As Integer = tb.SelectionStart
                    tb.Text = sText
                    If (iPos > tb.Text.Length) Then
                        tb.SelectionStart = tb.Text.Length
                    Else
                        tb.SelectionStart = iPos
                    End If
                End If
            End If

            Return (isChanged)
        End Function

        ''' <summary>
        ''' Builds OpenMark, an optional operator part, the command source part and the machine
        ''' event part, joined by ArgumentSeparator plus a space, then CloseMark. Returns an empty
        ''' string when there is no machine tool, remote requests are disabled, or there is no data
        ''' item, no command set or no MachineEvent command.
        ''' </summary>
        Public Overloads Function toString(ByVal format As ToStringFormatEnum, ByVal timeStamp As Date) As String
            Dim mt As MachineTool = Me.MachineTool
            If (mt Is Nothing) Then
                Return ("")
            End If

            If (mt.IsRemoteRequestCommandEnabled = False) Then
                Return ("")
            End If

            Dim di As DataItem = Me.DataItem
            If (di Is Nothing) Then
                Return ("")
            End If

            Dim commands As RemoteRequestCommands = mt.RemoteRequestCommands
            If (commands Is Nothing) Then
                Return ("")
            End If

            commands.Refresh()
            Dim common As RemoteRequestCommandCommon = commands.CommandCommon
            Dim commandEvent As RemoteRequestCommand = commands.ById(RemoteRequestCommand.CommandIdEnum.MachineEvent)
            If (commandEvent Is Nothing) Then
                Return ("")
            End If

            ' This may be missing; ToStringCommandSource then returns an empty part, but the
            ' separator and space after it are still written.
            Dim commandSource As RemoteRequestCommand = commands.ById(RemoteRequestCommand.CommandIdEnum.CommandSource)

            ' Without an active user the operator part and its separator are left out: OpenMark,
            ' source, separator, space, event, CloseMark.
            Dim user As User = GlobalData.MyData.ActiveUser
            If (user Is Nothing) Then
                Return (String.Format("{0}{1}{2} {3}{4}",
                                      common.OpenMark,
                                      ToStringCommandSource(commandSource),
                                      common.ArgumentSeparator,
                                      ToStringMachineEvent(format, di, common, commandEvent, timeStamp),
                                      common.CloseMark))
            End If

            Dim commandUser As RemoteRequestCommand = commands.ById(RemoteRequestCommand.CommandIdEnum.OperatorIdentification)

            ' With a user: OpenMark, "OperatorCommandText UserName", separator, space,
            ' "SourceCommandText MDI", separator, space, event part, CloseMark.
            Return (String.Format("{0}{1}{2} {3}{4} {5}{6}",
                                  common.OpenMark,
                                  ToStringOperatorId(user, commandUser),
                                  common.ArgumentSeparator,
                                  ToStringCommandSource(commandSource),
                                  common.ArgumentSeparator,
                                  ToStringMachineEvent(format, di, common, commandEvent, timeStamp),
                                  common.CloseMark))
        End Function

        ''' <summary>
        ''' Returns the command text, a space and the section prefix constant, or an empty string
        ''' when the command is absent or is not the CommandSource command.
        ''' </summary>
        Private Function ToStringCommandSource(ByVal command As RemoteRequestCommand) As String
            If (command Is Nothing) Then
                Return ("")
            End If

            If (command.CommandId <> RemoteRequestCommand.CommandIdEnum.CommandSource) Then
                Return ("")
            End If

            Return (String.Format("{0} {1}", command.CommandText, _strcSectionPrefix))
        End Function

        ''' <summary>
        ''' Returns the command text, a space and the user name, or an empty string when the user or
        ''' command is absent or the command is not OperatorIdentification.
        ''' </summary>
        Private Function ToStringOperatorId(ByVal user As User, ByVal command As RemoteRequestCommand) As String
            If (user Is Nothing) Then
                Return ("")
            End If

            If (command Is Nothing) Then
                Return ("")
            End If

            If (command.CommandId <> RemoteRequestCommand.CommandIdEnum.OperatorIdentification) Then
                Return ("")
            End If

            Return (String.Format("{0} {1}", command.CommandText, user.UserName))
        End Function

        ''' <summary>
        ''' Produces "CommandText DataItemLabel" followed by fields, each led by
        ''' ArgumentSeparatorEvent, in a fixed order: identifier, item data, value label, job number
        ''' or cycle time, value data, timestamp. A field is written only when the data item or
        ''' value calls for it, so the number and positions of fields depend on the data item's
        ''' settings. Free text goes through ReplaceArgumentSeparators so its content cannot add
        ''' fields.
        ''' </summary>
        Private Function ToStringMachineEvent(ByVal format As ToStringFormatEnum, ByVal dataItem As DataItem, ByVal common As RemoteRequestCommandCommon, ByVal command As RemoteRequestCommand, ByVal timeStamp As Date) As String
            If (dataItem Is Nothing) Then
                Return ("")
            End If

            If (common Is Nothing) Then
                Return ("")
            End If

            If (command Is Nothing) Then
                Return ("")
            End If

            If (command.CommandId <> RemoteRequestCommand.CommandIdEnum.MachineEvent) Then
                Return ("")
            End If

            Dim sb As StringBuilder = New StringBuilder
            sb.AppendFormat("{0} {1}",
                            command.CommandText,
                            dataItem.DataItemLabel)

            If (dataItem.RequiresIdentifier = True) Then
                ' NcFile and User identifiers print the object in the data item's identifier mode.
                ' A missing object still writes the separator, leaving an empty field. Identifier
                ' types other than NcFile, User and Text add nothing.
                Select Case dataItem.IdentifierObjectTypeId
                    Case IdentifierObjectInterface.TypeIdEnum.NcFile,
                         IdentifierObjectInterface.TypeIdEnum.User
                        If (Me.IdentifierObject IsNot Nothing) Then
                            sb.AppendFormat("{0}{1}", common.ArgumentSeparatorEvent, Me.IdentifierObject.toString(dataItem.IdentifierObjectModeId))
                        Else
                            sb.Append(common.ArgumentSeparatorEvent)
                        End If

                    Case IdentifierObjectInterface.TypeIdEnum.Text
                        sb.AppendFormat("{0}{1}", common.ArgumentSeparatorEvent, common.ReplaceArgumentSeparators(Me.IdentifierText))
                End Select
            End If

            If (dataItem.HasItemData = True) Then
                Dim itemDataText As String = ""
                ' Nothing and DBNull give an empty field; the field itself is still written.
                If ((Me.ItemData IsNot Nothing) AndAlso (IsDBNull(Me.ItemData) = False)) Then
                    itemDataText = Me.ItemData.toString
                End If
                sb.AppendFormat("{0}{1}", common.ArgumentSeparatorEvent, common.ReplaceArgumentSeparators(itemDataText))
            End If

            Dim oValue As ValueBase = Nothing
            Dim hasValue As Boolean = False

            ' Only Session and State data items carry a value; hasValue records that a value was
            ' expected even when none is selected.
            Select Case dataItem.ValueTypeId
                Case MdiValue.ValueTypeIdEnum.Session
                    oValue = Me.SessionValue
                    hasValue = True
                Case MdiValue.ValueTypeIdEnum.State
                    oValue = Me.StateValue
                    hasValue = True
            End Select

            If (oValue IsNot Nothing) Then
                sb.AppendFormat("{0}{1}",
                                common.ArgumentSeparatorEvent,
                                oValue.RemoteRequestCommandLabel)

                ' Job number or cycle time is added only for a session value whose role is Open.
                ' If the data item requires both, only the job number is written. Cycle time is
                ' sent in whole minutes rounded up, e.g. 61 seconds gives 2.
                If (dataItem.RequiresJobNumber = True) Or (dataItem.RequiresCycleTime = True) Then
                    Dim oSession As SessionValue = TryCast(oValue, SessionValue)
                    If (oSession IsNot Nothing) Then
                        If (oSession.Role = SessionValue.RoleEnum.Open) Then
                            If (dataItem.RequiresJobNumber = True) Then
                                sb.AppendFormat("{0}{1}", common.ArgumentSeparatorEvent, common.ReplaceArgumentSeparators(Me.JobNumber))
                            Else
                                sb.AppendFormat("{0}{1}", common.ArgumentSeparatorEvent, Me.CycleTimeToMinutes())
                            End If
                        End If
                    End If
                End If

                ' Value data goes through the same Nothing/DBNull handling as item data.
                If (oValue.HasData = True) Then
                    Dim itemDataText As String = ""
                    If ((Me.ValueData IsNot Nothing) AndAlso (IsDBNull(Me.ValueData) = False)) Then
                        itemDataText = Me.ValueData.toString
                    End If
                    sb.AppendFormat("{0}{1}", common.ArgumentSeparatorEvent, common.ReplaceArgumentSeparators(itemDataText))
                End If
            Else
                ' A value was expected but none is selected: a lone separator stands for the empty
                ' value field, and no job number, cycle time or value data follows it.
                If (hasValue = True) Then
                    sb.Append(common.ArgumentSeparatorEvent)
                End If
            End If

            ' Only Submit appends the timestamp; Preview and History end after the value fields.
            ' The time part uses a 24-hour clock, so 14:05:09 renders as 140509.
            Select Case format
                Case ToStringFormatEnum.Submit
                    Dim sTimeStamp As String = timeStamp.ToString("yyyyMMdd HHmmss")
                    sb.AppendFormat("{0}{1}", common.ArgumentSeparatorEvent, sTimeStamp)
            End Select

            Return (sb.ToString)
        End Function

        ''' <summary>
        ''' Selects how the machine event part ends; in this class only Submit differs, by adding
        ''' the timestamp.
        ''' </summary>
        Public Enum ToStringFormatEnum
            Preview
            Submit
            History
        End Enum

        ''' <summary>
        ''' Writes the selected machine id to the base section, then the parts of the data item
        ''' selection chosen by ruleId. Does nothing without a machine tool or a user profile; every
        ''' other section name contains the machine id.
        ''' </summary>
        Public Sub SaveToProfile(ByVal ruleId As SaveRuleEnum)
            If (Me.MachineTool Is Nothing) Then
                Return
            End If

            Dim oProfile As Sfm800DbRules.UserProfile = My.Application.DbRulesWrapper.UserProfile
            If (oProfile Is Nothing) Then
                Return
            End If

            ' Debug.Print only runs in builds with DEBUG defined.
            Debug.Print(String.Format("Profile Location: {0}", oProfile.GetStorageLocationDescription))

            oProfile.SaveEntryInteger(Me.SectionName(SectionIdEnum.Base), Me.EntryName(EntryIdEnum.SelectedMachineId), Me.MachineTool.Id)
            Me.SaveToProfileDataItemDetails(oProfile, ruleId)
        End Sub

        ''' <summary>
        ''' Always records the data item id under the machine's section. The Machine and DataItem
        ''' rules then save the identifier, item data and value. Identifier and ItemData save only
        ''' their own part. Value and ValueData both save the whole value group. With no data item,
        ''' only the machine id from SaveToProfile gets written.
        ''' </summary>
        Private Sub SaveToProfileDataItemDetails(ByVal oProfile As Sfm800DbRules.UserProfile, ByVal ruleId As SaveRuleEnum)
            Dim di As DataItem = Me.DataItem
            If (di IsNot Nothing) Then
                oProfile.SaveEntryInteger(Me.SectionName(SectionIdEnum.Machine), Me.EntryName(EntryIdEnum.DataItemId), Me.DataItem.Id)

                Select Case ruleId
                    Case SaveRuleEnum.Machine,
                         SaveRuleEnum.DataItem,
                         SaveRuleEnum.Identifier
                        Me.SaveToProfileDataItemIdentifier(oProfile, di)
                End Select

                Select Case ruleId
                    Case SaveRuleEnum.Machine,
                         SaveRuleEnum.DataItem,
                         SaveRuleEnum.ItemData
                        Me.SaveToProfileDataItemItemData(oProfile, di)
                End Select

                Select Case ruleId
                    Case SaveRuleEnum.Machine,
                         SaveRuleEnum.DataItem,
                         SaveRuleEnum.Value,
                         SaveRuleEnum.ValueData
                        Me.SaveToProfileValue(oProfile, di)
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Saves item data only when the data item has item data and a value is set. Float and
        ''' Integer go to typed entries; every other type, Text included, goes to the text entry.
        ''' CType converts the stored Object, so it must hold something convertible to that type.
        ''' </summary>
        Private Sub SaveToProfileDataItemItemData(ByVal oProfile As Sfm800DbRules.UserProfile, ByVal di As DataItem)
            With di
                If (.HasItemData = True) Then
                    If (Me.ItemData IsNot Nothing) Then
                        Dim sSection As String = Me.SectionName(SectionIdEnum.DataItem)
                        Select Case .ItemDataTypeId
                            Case DataItem.ItemDataTypeIdEnum.Float
                                oProfile.SaveEntryDouble(sSection, Me.EntryName(EntryIdEnum.ItemDataFloat), CType(Me.ItemData, Double))
                            Case DataItem.ItemDataTypeIdEnum.Integer
                                oProfile.SaveEntryInteger(sSection, Me.EntryName(EntryIdEnum.ItemDataInteger), CType(Me.ItemData, Integer))
                            Case Else
                                oProfile.SaveEntryString(sSection, Me.EntryName(EntryIdEnum.ItemDataText), CType(Me.ItemData, String))
                        End Select
                    End If
                End If
            End With
        End Sub

        ''' <summary>
        ''' NcFile stores the file id and User stores the user id; TryCast skips the write when the
        ''' object is not of the type the data item names. Any other identifier type stores trimmed
        ''' text, and blank text writes nothing.
        ''' </summary>
        Private Sub SaveToProfileDataItemIdentifier(ByVal oProfile As Sfm800DbRules.UserProfile, ByVal di As DataItem)
            With di
                If (.RequiresIdentifier = True) Then
                    Dim sSection As String = Me.SectionName(SectionIdEnum.DataItem)
                    Select Case .IdentifierObjectTypeId
                        Case IdentifierObjectInterface.TypeIdEnum.NcFile,
                             IdentifierObjectInterface.TypeIdEnum.User
                            If (Me.IdentifierObject IsNot Nothing) Then
                                Select Case .IdentifierObjectTypeId
                                    Case IdentifierObjectInterface.TypeIdEnum.NcFile
                                        Dim oNcFile As NcFile = TryCast(Me.IdentifierObject, NcFile)
                                        If (oNcFile IsNot Nothing) Then
                                            oProfile.SaveEntryInteger(sSection, Me.EntryName(EntryIdEnum.IdentifierNcFile), oNcFile.Id)
                                        End If
                                    Case IdentifierObjectInterface.TypeIdEnum.User
                                        Dim oUser As User = TryCast(Me.IdentifierObject, User)
                                        If (oUser IsNot Nothing) Then
                                            oProfile.SaveEntryInteger(sSection, Me.EntryName(EntryIdEnum.IdentifierUser), oUser.UserId)
                                        End If
                                End Select
                            End If

                        Case Else
                            Dim sValue As String = Me.IdentifierText.Trim
                            If (sValue.Length > 0) Then
                                oProfile.SaveEntryString(sSection, Me.EntryName(EntryIdEnum.IdentifierText), sValue)
                            End If
                    End Select
                End If
            End With
        End Sub

        ''' <summary>
        ''' Session data items save job number and cycle time when required, then the session value;
        ''' State items save only the state value; other value types save nothing.
        ''' </summary>
        Private Sub SaveToProfileValue(ByVal oProfile As Sfm800DbRules.UserProfile, ByVal di As DataItem)
            With di
                Select Case .ValueTypeId
                    Case MdiValue.ValueTypeIdEnum.Session
                        If (.RequiresJobNumber = True) Then
                            Me.SaveToProfileJobNumber(oProfile, Me.JobNumber)
                        End If
                        If (.RequiresCycleTime = True) Then
                            Me.SaveToProfileCycleTime(oProfile, Me.CycleTimeToMinutes())
                        End If
                        Me.SaveToProfileValueObject(oProfile, Me.SessionValue)

                    Case MdiValue.ValueTypeIdEnum.State
                        Me.SaveToProfileValueObject(oProfile, Me.StateValue)

                End Select
            End With
        End Sub

        ''' <summary>
        ''' A blank job number deletes the entry, so recovery falls back to the data item's
        ''' JobNumberDefault.
        ''' </summary>
        Private Sub SaveToProfileJobNumber(ByVal oProfile As Sfm800DbRules.UserProfile, ByVal jobNumber As String)
            Dim sSection As String = Me.SectionName(SectionIdEnum.DataItem)
            Dim sJobNumber As String = jobNumber.Trim
            If (sJobNumber.Length = 0) Then
                oProfile.DeleteEntry(sSection, Me.EntryName(EntryIdEnum.JobNumber))
            Else
                oProfile.SaveEntryString(sSection, Me.EntryName(EntryIdEnum.JobNumber), sJobNumber)
            End If
        End Sub

        ''' <summary>
        ''' Stores seconds rebuilt from whole minutes, so a 90-second cycle time is saved as 2 × 60
        ''' = 120. A negative count deletes the entry, and recovery then uses
        ''' CycleTimeSecondsDefault.
        ''' </summary>
        Private Sub SaveToProfileCycleTime(ByVal oProfile As Sfm800DbRules.UserProfile, ByVal cycleTimeInMinutes As Integer)
            Dim sSection As String = Me.SectionName(SectionIdEnum.DataItem)
            If (cycleTimeInMinutes >= 0) Then
                oProfile.SaveEntryInteger(sSection, Me.EntryName(EntryIdEnum.CycleTime), (cycleTimeInMinutes * SecondsPerMinute))
            Else
                oProfile.DeleteEntry(sSection, Me.EntryName(EntryIdEnum.CycleTime))
            End If
        End Sub

        ''' <summary>
        ''' The type id, list record id and record id go under the data item section. Value data
        ''' goes under a ValueItem section keyed by the value's Key, so each value keeps its own
        ''' stored data.
        ''' </summary>
        Private Sub SaveToProfileValueObject(ByVal oProfile As Sfm800DbRules.UserProfile, ByVal oValue As ValueBase)
            If (oValue Is Nothing) Then
                Return
            End If

            Dim sSection As String = Me.SectionName(SectionIdEnum.DataItem)
            oProfile.SaveEntryInteger(sSection, Me.EntryName(EntryIdEnum.ValueTypeId), oValue.ValueTypeId)
            oProfile.SaveEntryInteger(sSection, Me.EntryName(EntryIdEnum.ListRecordId), oValue.ListRecordId)
            oProfile.SaveEntryInteger(sSection, Me.EntryName(EntryIdEnum.ValueRecordId), oValue.RecordId)
            ' SectionName without a value argument picks SessionValue or StateValue by the data
            ' item's value type; when called from SaveToProfileValue that is the same object as
            ' oValue.
            If (oValue.HasData = True) AndAlso (Me.ValueData IsNot Nothing) Then
                sSection = Me.SectionName(SectionIdEnum.ValueItem)
                Select Case oValue.DataTypeId
                    Case ValueBase.ValueDataTypeIdEnum.Float
                        oProfile.SaveEntryDouble(sSection, Me.EntryName(EntryIdEnum.ValueDataFloat), CType(Me.ValueData, Double))
                    Case ValueBase.ValueDataTypeIdEnum.Integer
                        oProfile.SaveEntryInteger(sSection, Me.EntryName(EntryIdEnum.ValueDataInteger), CType(Me.ValueData, Integer))
                    Case ValueBase.ValueDataTypeIdEnum.Text
                        oProfile.SaveEntryString(sSection, Me.EntryName(EntryIdEnum.ValueDataText), CType(Me.ValueData, String))
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Restores the whole selection: the machine id from the base section (0 when absent) is
        ''' looked up among the global machine tools, then that machine's data item and details
        ''' follow.
        ''' </summary>
        Public Sub RecoverFromProfile()
            Dim oProfile As Sfm800DbRules.UserProfile = My.Application.DbRulesWrapper.UserProfile
            If (oProfile Is Nothing) Then
                Return
            End If

            Dim mtId As Integer = oProfile.GetEntryInteger(Me.SectionName(SectionIdEnum.Base), Me.EntryName(EntryIdEnum.SelectedMachineId), 0)
            Me.RecoverFromProfile(oProfile, GlobalData.MyData.MachineTools.ItemById(mtId))
        End Sub

        ''' <summary>
        ''' Setting the machine clears its data item; the saved data item and its details are then
        ''' read for it.
        ''' </summary>
        Public Sub RecoverFromProfile(ByVal mt As MachineTool)
            Dim oProfile As Sfm800DbRules.UserProfile = My.Application.DbRulesWrapper.UserProfile
            If (oProfile Is Nothing) Then
                Return
            End If

            Me.RecoverFromProfile(oProfile, mt)
        End Sub

        ''' <summary>
        ''' Restores details for the given data item on the current machine; MachineTool must
        ''' already be set, because the data item section name includes its id.
        ''' </summary>
        Public Sub RecoverFromProfile(ByVal di As DataItem)
            Dim oProfile As Sfm800DbRules.UserProfile = My.Application.DbRulesWrapper.UserProfile
            If (oProfile Is Nothing) Then
                Return
            End If

            Me.RecoverFromProfile(oProfile, di)
        End Sub

        Private Sub RecoverFromProfile(ByVal oProfile As Sfm800DbRules.UserProfile, ByVal mt As MachineTool)
            ' A null machine simply leaves the selection cleared.
            Me.MachineTool = mt
            If (mt IsNot Nothing) Then
                Me.RecoverFromProfileMachineDetails(oProfile)
            End If
        End Sub

        Private Sub RecoverFromProfile(ByVal oProfile As Sfm800DbRules.UserProfile, ByVal di As DataItem)
            ' Setting DataItem first clears the old details; details are then read only when di is
            ' not null.
            Me.DataItem = di
            Me.RecoverFromProfileDataItemDetails(oProfile, di)
        End Sub

        Private Sub RecoverFromProfileMachineDetails(ByVal oProfile As Sfm800DbRules.UserProfile)
            Dim sSection As String = Me.SectionName(SectionIdEnum.Machine)
            ' A missing entry gives 0, and whatever ItemById returns for that id becomes the data
            ' item; when it is Nothing, no details are read.
            Dim iId As Integer = oProfile.GetEntryInteger(sSection, Me.EntryName(EntryIdEnum.DataItemId), 0)

            Dim dataitems As DataItems = GlobalData.MyData.DataItems
            dataitems.Refresh()
            Me.DataItem = dataitems.ItemById(iId)
            dataitems = Nothing

            Me.RecoverFromProfileDataItemDetails(oProfile, Me.DataItem)
        End Sub

        Private Sub RecoverFromProfileDataItemDetails(ByVal oProfile As Sfm800DbRules.UserProfile, ByVal di As DataItem)
            If (di IsNot Nothing) Then
                ' Identifier and item data read Me.DataItem, which both callers have already set
                ' to di.
                Me.RecoverFromProfileDataItemIdentifier(oProfile)
                Me.RecoverFromProfileDataItemItemData(oProfile)
                Me.RecoverFromProfileValue(oProfile, di)
            End If
        End Sub

        Private Sub RecoverFromProfileValue(ByVal oProfile As Sfm800DbRules.UserProfile, ByVal di As DataItem)
            With di
                ' Session items restore job number and cycle time before the value object; State
                ' items restore only the value object; other value types restore nothing.
                Select Case .ValueTypeId
                    Case MdiValue.ValueTypeIdEnum.Session,
                         MdiValue.ValueTypeIdEnum.State
                        Select Case .ValueTypeId
                            Case MdiValue.ValueTypeIdEnum.Session
                                Me.RecoverFromProfileJobNumber(oProfile, di)
                                Me.RecoverFromProfileCycleTime(oProfile, di)
                        End Select
                        Me.RecoverFromProfileValueObject(oProfile, di)
                End Select
            End With
        End Sub

        Private Sub RecoverFromProfileJobNumber(ByVal oProfile As Sfm800DbRules.UserProfile, ByVal di As DataItem)
            If (di.RequiresJobNumber = False) Then
                ' A data item that does not need a job number gets an empty one; otherwise a
                ' missing entry yields JobNumberDefault.
                Me.JobNumber = ""
            Else
                Dim sSection As String = Me.SectionName(SectionIdEnum.DataItem)
                Me.JobNumber = oProfile.GetEntryString(sSection, Me.EntryName(EntryIdEnum.JobNumber), di.JobNumberDefault)
            End If
        End Sub

        Private Sub RecoverFromProfileCycleTime(ByVal oProfile As Sfm800DbRules.UserProfile, ByVal di As DataItem)
            If (di.RequiresCycleTime = False) Then
                Me.CycleTime = TimeSpan.Zero
            Else
                Dim sSection As String = Me.SectionName(SectionIdEnum.DataItem)
                ' Stored seconds, or CycleTimeSecondsDefault when missing; a saved 120 restores as
                ' two minutes.
                Dim seconds As Double = oProfile.GetEntryDouble(sSection, Me.EntryName(EntryIdEnum.CycleTime), di.CycleTimeSecondsDefault)
                Me.CycleTime = TimeSpan.FromSeconds(seconds)
            End If
        End Sub

        Private Sub RecoverFromProfileValueObject(ByVal oProfile As Sfm800DbRules.UserProfile, ByVal di As DataItem)
            Dim sSection As String = Me.SectionName(SectionIdEnum.DataItem)
            ' The stored value is used only when its type id matches the data item's current value
            ' type; otherwise the value stays unset.
            Dim iValueTypeId As ValueBase.ValueTypeIdEnum = oProfile.GetEntryInteger(sSection, Me.EntryName(EntryIdEnum.ValueTypeId), 0)
            If (di.ValueTypeId = iValueTypeId) Then
                Dim iListRecordId As Integer = oProfile.GetEntryInteger(sSection, Me.EntryName(EntryIdEnum.ListRecordId), 0)

                Dim oList As ValueList = Nothing
                Select Case di.ValueTypeId
                    Case MdiValue.ValueTypeIdEnum.Session
                        oList = di.SessionList

                    Case MdiValue.ValueTypeIdEnum.State
                        oList = di.StateList

                    Case Else
                        Return
                End Select
                If (oList Is Nothing) Then
                    Return
                End If

                ' The value is found by record id in the data item's session or state list; an id
                ' not in that list leaves the value unset.
                Dim iValueRecordId As Integer = oProfile.GetEntryInteger(sSection, Me.EntryName(EntryIdEnum.ValueRecordId), 0)
                Dim oValue As ValueBase = oList.ItemById(iValueRecordId)
                If (oValue Is Nothing) Then
                    Return
                End If

                Select Case oValue.ValueTypeId
                    Case MdiValue.ValueTypeIdEnum.Session
                        Me.SessionValue = CType(oValue, SessionValue)

                    Case MdiValue.ValueTypeIdEnum.State
                        Me.StateValue = CType(oValue, StateValue)
                End Select
                If (oValue.HasData = True) Then
                    ' Value data is read with the found value passed in, so the ValueItem section
                    ' uses that value's Key.
                    Me.ValueData = Me.RecoverFromProfileValueData(oProfile, oValue)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns Nothing when there is no profile; otherwise the data stored for v on the current
        ''' machine and data item.
        ''' </summary>
        Public Function RecoverFromProfileValueData(ByVal v As ValueBase) As Object
            Dim oProfile As Sfm800DbRules.UserProfile = My.Application.DbRulesWrapper.UserProfile
            If (oProfile Is Nothing) Then
                Return Nothing
            End If

            Return Me.RecoverFromProfileValueData(oProfile, v)
        End Function

        ''' <summary>
        ''' Returns an empty string for a null value, a value without data or an unknown data type.
        ''' Otherwise returns a Double, Integer or String, defaulting to 0.0, 0 or an empty string
        ''' when the entry is missing.
        ''' </summary>
        Private Function RecoverFromProfileValueData(ByVal oProfile As Sfm800DbRules.UserProfile, ByVal v As ValueBase) As Object
            If (v Is Nothing) Then
                Return ("")
            End If

            If (v.HasData = True) Then
                Dim sSection As String = Me.SectionName(SectionIdEnum.ValueItem, v)
                Select Case v.DataTypeId
                    Case ValueBase.ValueDataTypeIdEnum.Float
                        Return (oProfile.GetEntryDouble(sSection, Me.EntryName(EntryIdEnum.ValueDataFloat), 0.0))
                    Case ValueBase.ValueDataTypeIdEnum.Integer
                        Return (oProfile.GetEntryInteger(sSection, Me.EntryName(EntryIdEnum.ValueDataInteger), 0))
                    Case ValueBase.ValueDataTypeIdEnum.Text
                        Return (oProfile.GetEntryString(sSection, Me.EntryName(EntryIdEnum.ValueDataText), ""))
                End Select
            End If

            Return ("")
        End Function

        Private Sub RecoverFromProfileDataItemItemData(ByVal oProfile As Sfm800DbRules.UserProfile)
            ' Cleared first, so a data item whose item data type is none of the three ends with
            ' Nothing.
            Me.ItemData = Nothing
            If (Me.DataItem.HasItemData = True) Then
                Dim sSection As String = Me.SectionName(SectionIdEnum.DataItem)
                Select Case Me.DataItem.ItemDataTypeId
                    Case DataItem.ItemDataTypeIdEnum.Float
                        Dim dData As Double = oProfile.GetEntryDouble(sSection, Me.EntryName(EntryIdEnum.ItemDataFloat), 0.0)
                        Me.ItemData = dData
                    Case DataItem.ItemDataTypeIdEnum.Integer
                        Dim iData As Integer = oProfile.GetEntryInteger(sSection, Me.EntryName(EntryIdEnum.ItemDataInteger), 0)
                        Me.ItemData = iData
                    Case DataItem.ItemDataTypeIdEnum.Text
                        Dim sData As String = oProfile.GetEntryString(sSection, Me.EntryName(EntryIdEnum.ItemDataText), "")
                        Me.ItemData = sData
                End Select
            End If
        End Sub

        Private Sub RecoverFromProfileDataItemIdentifier(ByVal oProfile As Sfm800DbRules.UserProfile)
            ' Any exception during the lookups leaves no identifier object and empty text instead
            ' of propagating.
            Try
                If (Me.DataItem.RequiresIdentifier = True) Then
                    Dim sSection As String = Me.SectionName(SectionIdEnum.DataItem)
                    Select Case Me.DataItem.IdentifierObjectTypeId
                        Case IdentifierObjectInterface.TypeIdEnum.NcFile
                            Dim iFileId As Integer = oProfile.GetEntryInteger(sSection, Me.EntryName(EntryIdEnum.IdentifierNcFile), 0)
                            ' NcFile and User identifiers become objects found by their stored id;
                            ' Users is refreshed before its lookup.
                            Me.IdentifierObject = GlobalData.MyData.NcFiles.ItemById(iFileId)

                        Case IdentifierObjectInterface.TypeIdEnum.User
                            Dim iUserId As Integer = oProfile.GetEntryInteger(sSection, Me.EntryName(EntryIdEnum.IdentifierUser), 0)
                            Dim usersTemp As Users = GlobalData.MyData.Users
                            usersTemp.Refresh()
                            Me.IdentifierObject = usersTemp.ById(iUserId)
                            usersTemp = Nothing

                        Case Else
                            Me.IdentifierText = oProfile.GetEntryString(sSection, Me.EntryName(EntryIdEnum.IdentifierText), "")
                    End Select
                Else
                    Me.IdentifierObject = Nothing
                    Me.IdentifierText = ""
                End If

            Catch ex As Exception
                Me.IdentifierObject = Nothing
                Me.IdentifierText = ""

            End Try
        End Sub

        ''' <summary>
        ''' Without a value argument, ValueItem sections take the current SessionValue or
        ''' StateValue.
        ''' </summary>
        Private Function SectionName(ByVal enmSectionId As SectionIdEnum) As String
            Return (Me.SectionName(enmSectionId, Nothing))
        End Function

        ''' <summary>
        ''' Section names nest: Base is "MDI:Base"; Machine appends the machine id; DataItem appends
        ''' ":DataItem:" and the data item id; ValueItem appends ":ValueItem:" and the value key, or
        ''' 0 when there is no value. Example: machine 3 and data item 7 give
        ''' "MDI:Machine:3:DataItem:7".
        ''' </summary>
        Private Function SectionName(ByVal enmSectionId As SectionIdEnum, ByVal v As ValueBase) As String
            If (System.Enum.IsDefined(GetType(SectionIdEnum), enmSectionId) = True) Then
                Select Case enmSectionId
                    Case SectionIdEnum.ValueItem
                        If (v Is Nothing) Then
                            Select Case DataItem.ValueTypeId
                                Case MdiValue.ValueTypeIdEnum.Session
                                    v = Me.SessionValue

                                Case MdiValue.ValueTypeIdEnum.State
                                    v = Me.StateValue
                            End Select
                        End If
                        If (v Is Nothing) Then
                            Return (Me.SectionName(SectionIdEnum.DataItem) & ":" & [Enum].GetName(enmSectionId.GetType, enmSectionId) & ":" & CType(0, String))
                        Else
                            Return (Me.SectionName(SectionIdEnum.DataItem) & ":" & [Enum].GetName(enmSectionId.GetType, enmSectionId) & ":" & v.Key)
                        End If

                    Case SectionIdEnum.DataItem
                        ' Requires both MachineTool and DataItem to be set.
                        Return (Me.SectionName(SectionIdEnum.Machine) & ":" & [Enum].GetName(enmSectionId.GetType, enmSectionId) & ":" & Me.DataItem.Id)

                    Case SectionIdEnum.Machine
                        Return (_strcSectionPrefix & _strcSectionDelimiter & [Enum].GetName(enmSectionId.GetType, enmSectionId) & _strcSectionDelimiter & Me.MachineTool.Id)

                    Case Else
                        Return (_strcSectionPrefix & _strcSectionDelimiter & [Enum].GetName(enmSectionId.GetType, enmSectionId))
                End Select
            End If

            ' An undefined section id gets a generic name ending in the enum's numeric value.
            Return ("MDIGenericSection:" & CType(enmSectionId, String))
        End Function

        ''' <summary>
        ''' Entry names are the enum member names, so JobNumber is stored as "JobNumber". Renaming a
        ''' member changes the profile key, and values stored under the old name are no longer
        ''' found.
        ''' </summary>
        Private Function EntryName(ByVal enmEntryId As EntryIdEnum) As String
            If (System.Enum.IsDefined(GetType(EntryIdEnum), enmEntryId) = True) Then
                Select Case enmEntryId
                    Case Else
                        Return ([Enum].GetName(enmEntryId.GetType, enmEntryId))
                End Select
            End If

            Return ("Entry:" & CType(enmEntryId, String))
        End Function

        Private Enum EntryIdEnum
            ''' <summary>
            ''' SelectedMachineId lives in the Base section and DataItemId in the Machine section;
            ''' ValueData entries are in ValueItem sections, and the rest are in DataItem sections.
            ''' </summary>
            SelectedMachineId

            DataItemId
            IdentifierNcFile
            IdentifierUser
            IdentifierText
            ItemDataFloat
            ItemDataInteger
            ItemDataText
            ValueTypeId
            ListRecordId
            ValueRecordId
            ValueDataFloat
            ValueDataInteger
            ValueDataText

            JobNumber
            CycleTime
        End Enum

        ''' <summary>
        ''' Chooses which parts SaveToProfile writes; SaveToProfileDataItemDetails maps each rule to
        ''' its parts.
        ''' </summary>
        Public Enum SaveRuleEnum
            Machine
            DataItem
            ItemData
            Identifier
            Value
            ValueData
        End Enum

        ''' <summary>
        ''' Member names appear inside section strings, so renaming one moves where its data is
        ''' stored.
        ''' </summary>
        Private Enum SectionIdEnum
            Base
            Machine
            DataItem
            ValueItem
        End Enum
    End Class
End Namespace
