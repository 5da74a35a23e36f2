Imports Sfm800DbRules
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class MainWindow
    Inherits System.Windows.Window

#Region "Fields"
    ' values selected by user for which we do not want to force
    ' the user to repeat selections like identifiers before we
    ' allow the user to SUBMIT.
    Private _selectedIdentifier As New Dictionary(Of String, Object) ' index by DataItem.Key for comfort
    ''' <summary>
    ''' Enum.GetValues counts the TypeIdEnum members, and a VB array bound is the upper index, so
    ''' there is one spare slot: three members give indices 0 to 3. Slots are indexed by the enum
    ''' value itself, so a defined member whose value is above the upper bound would throw
    ''' IndexOutOfRangeException. SelectedIdentifierByTypeId ignores values that are not defined
    ''' members.
    ''' </summary>
    Private _selectedIdentifierByTypeId([Enum].GetValues(GetType(MachineEvent.IdentifierObjectInterface.TypeIdEnum)).Length) As Object

    ' track the selection of ValueBase separately
    ' for each value so that we don't lose the current data
    ' associated with the value when the user navigates among
    ' the various values.
    Private _currentValue As MachineEvent.ValueBase = Nothing
    ''' <summary>
    ''' This is keyed by ValueBase.Key. CurrentValueData reads and writes it for the selected value,
    ''' and a missing key reads as an empty string.
    ''' </summary>
    Private _currentValueData As New Dictionary(Of String, String)

    ' track the data item, identifier, etc used for data entry
    Private _eventData As New MachineEvent.EventData

    ' track error messages so they can be evoked in a dialog
    Private _problemDetails As String = ""
    ''' <summary>
    ''' This is set in MainWindow_Loaded from HistoryListViewDataDictionary.Retrieve and written
    ''' back by Save when the window closes. Lookups before Loaded fail inside
    ''' GetSelectedHistoryListViewData and read as no history.
    ''' </summary>
    Private _HistoryListViewDataDictionary As HistoryListViewDataDictionary

    ' limit of count or entries in history list view
    Private Const conHistorySize As Long = 10

    ' control when we take certain actions as a result of listview events
    ' to avoid cascading events.
    Private IsEnabledWarnOnSubmit As Boolean = False
    Private IsCalculatedFilteredSessionsMarginSize As Boolean = False
    Private FilteredSessionsMarginWidth As Double = Double.NaN
    Private FilteredSessionsMarginHeight As Double = Double.NaN
    Private IsSettingUpHistoryListView As Boolean = False
    ''' <summary>
    ''' While this is True, UpdateSubmitButton returns at once. Loaded and the Select handlers hold
    ''' it during bulk control updates, and UpdateSubmitButton also sets it for its own run so that
    ''' change events it triggers do not re-enter.
    ''' </summary>
    Private _isUpdatingSubmitButton As Boolean = False
    ''' <summary>
    ''' This is the re-entry guard for UpdateWarningMessage; a nested call returns without doing
    ''' anything.
    ''' </summary>
    Private IsUpdatingWarningMessage As Boolean = False

    ''' <summary>
    ''' This is created on first use by MyUserFeedback.
    ''' </summary>
    Private _MyUserFeedback As UserFeedbackMDI = Nothing
    ''' <summary>
    ''' WithEvents wires _dispatcherTimer_Tick to whatever instance is assigned, so SetupTimer only
    ''' creates and starts it, and assigning Nothing in CleanupTimer unhooks it.
    ''' </summary>
    Private WithEvents _dispatcherTimer As System.Windows.Threading.DispatcherTimer = Nothing

#End Region
#Region "Initialization"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' This lets SizeToContent size the window afresh after controls are shown or hidden. The
    ''' minimum sizes and the history list size are cleared, and the maximum becomes the working
    ''' area of the monitor under the window.
    ''' </summary>
    Private Sub ResetSizeRules()
        MinHeight = 0
        MinWidth = 0
        SizeToContent = Windows.SizeToContent.WidthAndHeight
        HistoryListView.Width = Double.NaN
        HistoryListView.Height = Double.NaN

        Dim ra As System.Drawing.Rectangle = GetWorkingArea()
        MaxWidth = ra.Width
        MaxHeight = ra.Height
    End Sub

    Private Function GetWorkingArea() As System.Drawing.Rectangle

        ' get the top left corner of the window
        Dim ptTL As System.Windows.Point = New System.Windows.Point(0, 0)
        ' PointToScreen throws InvalidOperationException when the window has no presentation
        ' source; every caller here runs from Loaded or a later user action.
        Dim ptPointTemp As System.Windows.Point = PointToScreen(ptTL)
        Dim pt As System.Drawing.Point = New System.Drawing.Point(CInt(ptPointTemp.X), CInt(ptPointTemp.Y))

        ' System.Windows.Forms.Screen picks the monitor closest to the point, and the rectangle is
        ' in System.Drawing pixels.
        Dim ra As System.Drawing.Rectangle = System.Windows.Forms.Screen.GetWorkingArea(pt)
        Dim b As System.Drawing.Rectangle = System.Windows.Forms.Screen.GetBounds(pt)
        Debug.Print(String.Format("Bounds: {0}, {1}, {2}, {3}", b.Left, b.Top, b.Width, b.Height))
        Debug.Print(String.Format("WorkAr: {0}, {1}, {2}, {3}", ra.Left, ra.Top, ra.Width, ra.Height))
        Return ra
    End Function

    Private Sub menuFileExit_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Windows.Application.Current.Shutdown()
    End Sub

    Private Sub MainWindow_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        My.Application.DbRulesWrapper.LogMessage("MainWindow_Closed: Start", Sfm800DbRules.DbRulesWrapper.EMessageLevel.DEBUG)

        My.Application.DbRulesWrapper.LogMessage("MainWindow_Closed: end")
    End Sub

    ''' <summary>
    ''' Saving happens only when the user confirms; CleanupTimer runs only when the window closes.
    ''' </summary>
    Private Sub MainWindow_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        My.Application.DbRulesWrapper.LogMessage("MainWindow_Closing: start", Sfm800DbRules.DbRulesWrapper.EMessageLevel.DEBUG)

        ' if the user does not want to end the applicuation
        ' then we'll finish this event immediately with
        ' the cancellation.
        If ConfirmOkToClose() Then
            ' since we're not really ending the event
            ' we'll manually save the state of the history list view
            StoreHistoryListView()
            ' StoreHistoryListView has to come first, so the current list is in the dictionary
            ' when it is saved.
            _HistoryListViewDataDictionary.Save()

            ' store the user's entry information in the profile 
            ' so that his entries persist between runs.
            EventData.SaveToProfile(EventData.SaveRuleEnum.Machine)
        Else
            ' This leaves the window open, and nothing is saved on this path.
            e.Cancel = True
        End If

        ' do most of ending the event by stopping the timers.
        If Not e.Cancel Then
            CleanupTimer()
        End If

        My.Application.DbRulesWrapper.LogMessage("MainWindow_Closing: end")
    End Sub

    ''' <summary>
    ''' This returns True only for OK.
    ''' </summary>
    Private Function ConfirmOkToClose() As Boolean
        Dim prompt As String = My.Resources.ConfirmOkToClosePrompt
        Dim title As String = My.Resources.ConfirmOkToCloseTitle
        ' DefaultButton2 makes Cancel the default, so Enter alone does not close the window.
        Dim r As MsgBoxResult = MsgBox(prompt, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, title)
        If r = MsgBoxResult.Ok Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The order is: user and workstation lookups; then, with Submit refreshes suppressed, the
    ''' history dictionary, profile recovery, the time rule and the control rebuild; then one Submit
    ''' refresh, the history list, the warning and the timer.
    ''' </summary>
    Private Sub MainWindow_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        My.Application.DbRulesWrapper.LogMessage("MainWindow_Loaded: start", Sfm800DbRules.DbRulesWrapper.EMessageLevel.DEBUG)

        Try

            Try
                ' update the window title with the version number later
                Me.Title = GlobalData.MyRoot.Info.Title

                ' determine how much of the main application views should
                ' take up ... say, most of, but not all of the screen
                Dim bIsAMessage As Boolean = False
                ' My.Computer.Screen is the primary screen, so a 1920-pixel working area caps the
                ' width at 1440. ResetSizeRules later replaces this with the full working area of
                ' the window's monitor.
                Me.MaxWidth = My.Computer.Screen.WorkingArea.Width * 0.75

                ' with or without TechSupport, we need just the basic user
                Dim ConUsers As New OleDb.OleDbConnection(GlobalData.MyRoot.Configuration.DbConfig.ConnectionString(Sfm800DbStructure.DbConfiguration.EDbType.DataCollection))
                Using ConUsers
                    ' OleDb binds ? placeholders by position, so the parameter name is ignored,
                    ' and the order of the AddWithValue calls must match the placeholders.
                    Using DaUser As New OleDb.OleDbDataAdapter("SELECT * FROM [UsersCCI] WHERE [Id] = ?", ConUsers)
                        DaUser.SelectCommand.Parameters.AddWithValue("@Id", GlobalData.MyRoot.Configuration.UserId)
                        Using DsUsers As New DataSet
                            Try
                                DaUser.Fill(DsUsers)
                                ' An empty result still yields a table with no rows; both cases
                                ' show MissingObjectLabel.
                                If 0 = DsUsers.Tables.Count Then
                                    Me.lblUser.Content = My.Resources.MissingObjectLabel
                                Else
                                    Dim TblUsers As DataTable = DsUsers.Tables(0)
                                    If 0 = TblUsers.Rows.Count Then
                                        Me.lblUser.Content = My.Resources.MissingObjectLabel
                                    Else
                                        Dim RowUser As DataRow = TblUsers.Rows(0)
                                        Me.lblUser.Content = RowUser.Item("UserName").ToString
                                        ' LoggedInUserName is set only when a row is found;
                                        ' otherwise it keeps its previous value.
                                        EventData.LoggedInUserName = Me.lblUser.Content.ToString
                                    End If
                                End If
                            Catch ex As Exception
                                Me.lblUser.Content = My.Resources.MissingObjectLabel
                                Me.txtMessage.Text = ex.ToString
                                ' A failed user lookup skips the workstation lookup, so txtMessage
                                ' shows only this first exception.
                                bIsAMessage = True
                            End Try
                        End Using
                    End Using
                End Using

                If (bIsAMessage = False) Then
                    Dim ConWorkstation As New OleDb.OleDbConnection(GlobalData.MyRoot.Configuration.DbConfig.ConnectionString(Sfm800DbStructure.DbConfiguration.EDbType.DataCollection))
                    Using ConWorkstation
                        Using DaWs As New OleDb.OleDbDataAdapter("SELECT * FROM [Workstation] WHERE [Id] = ?", ConWorkstation)
                            DaWs.SelectCommand.Parameters.AddWithValue("@Id", GlobalData.MyRoot.Configuration.WorkstationId)
                            Using DsWs As New DataSet
                                Try
                                    DaWs.Fill(DsWs)
                                    If (0 = DsWs.Tables.Count) Then
                                        Me.lblWorkstation.Content = My.Resources.MissingObjectLabel
                                    Else
                                        Dim TblWs As DataTable = DsWs.Tables(0)
                                        If (0 = TblWs.Rows.Count) Then
                                            Me.lblWorkstation.Content = My.Resources.MissingObjectLabel
                                        Else
                                            Dim RowWs As DataRow = TblWs.Rows(0)
                                            Me.lblWorkstation.Content = RowWs.Item("Name").ToString
                                            EventData.LoggedInWorkstationName = Me.lblWorkstation.Content.ToString
                                        End If
                                    End If
                                Catch ex As Exception
                                    Me.lblWorkstation.Content = My.Resources.MissingObjectLabel
                                    Me.txtMessage.Text = ex.ToString
                                    bIsAMessage = True
                                End Try
                            End Using
                        End Using
                    End Using
                End If

                ' The message strip appears only when a lookup threw; a missing row shows
                ' MissingObjectLabel without it.
                If bIsAMessage Then
                    BorderMessage.Visibility = Windows.Visibility.Visible
                Else
                    BorderMessage.Visibility = Windows.Visibility.Collapsed
                End If

                ' start preventing the extra running of the submit button logic, since later
                ' the control and data will be setup ... running that logic now
                ' is a waste and each control will not be setup yet
                IsUpdatingSubmitButton = True

                ' do comparable setups for the controls on the edit tab
                '
                _HistoryListViewDataDictionary = HistoryListViewDataDictionary.Retrieve()

                ' attempt to recover any user selections from an earlier time
                EventData.RecoverFromProfile()

                If Not EventData.MachineTool Is Nothing Then
                    lblMachine.Content = EventData.MachineTool
                End If

                ' Selecting the Current rule raises DateTimeRuleComboBox_SelectionChanged, whose
                ' UpdateSubmitButton call is suppressed by the flag set above.
                SetupDateTimeRule()

                EventData.RecoverFromProfile()

                ' update the edit tab for the possibility
                ' that we've recovered some previously entered values
                UpdateAfterMachineOrDataItemChanged()

                ' ensure the submit button is updated
                IsUpdatingSubmitButton = False
                ' This is the one full refresh, after all recovered values are in the controls.
                UpdateSubmitButton()

                ' This needs the recovered machine and data item; without either, the list is left
                ' empty.
                SetupHistoryListView()

                UpdateWarningMessage()

                ' The timer is started last, so the first tick, one second later, relabels the
                ' recovered machine.
                SetupTimer()

                Debug.Print("Done with updates")


            Catch ex As Exception
                ' An exception here leaves the window open with whatever setup had finished, and
                ' the timer is not started when the failure comes before it.
                MsgBox("Processing error: " & Sfm800DbStructure.Common.FormatMessage(ex))
            End Try
        Finally
            ' This clears the flag even when setup failed before the explicit reset above.
            IsUpdatingSubmitButton = False
        End Try

        My.Application.DbRulesWrapper.LogMessage("MainWindow_Loaded: end")

    End Sub

#End Region
#Region "DateTime Rule"
    ''' <summary>
    ''' setup possible option for specifying date time
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetupDateTimeRule()
        ' There is one entry per RuleId in declaration order, with Current selected by default.
        With Me.DateTimeRuleComboBox
            .Items.Clear()
            For Each o As DateTimeRule In DateTimeRules.Items
                .Items.Add(o)
            Next
            SelectedDateTimeRuleId = DateTimeRule.RuleId.Current
        End With
    End Sub

    ''' <summary>
    ''' Get reads Current when nothing is selected. Setting a RuleId with no matching entry leaves
    ''' the selection unchanged; a match raises SelectionChanged.
    ''' </summary>
    Private Property SelectedDateTimeRuleId() As DateTimeRule.RuleId
        Get
            With Me.DateTimeRuleComboBox
                Dim o As DateTimeRule = TryCast(.SelectedItem, DateTimeRule)
                If (o Is Nothing) Then
                    Return DateTimeRule.RuleId.Current
                Else
                    Return o.Id
                End If
            End With
        End Get
        Set(ByVal value As DateTimeRule.RuleId)
            With Me.DateTimeRuleComboBox
                For Each o As Object In .Items
                    Dim dtr As DateTimeRule = TryCast(o, DateTimeRule)
                    If (dtr IsNot Nothing) Then
                        If (dtr.Id = value) Then
                            .SelectedItem = dtr
                        End If
                    End If
                Next
            End With
        End Set
    End Property
#End Region
#Region "Create Tab"
    ''' <summary>
    ''' click to select machine
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub SelectMachineButton_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        My.Application.DbRulesWrapper.LogMessage("SelectMachineButton_Click: begin", Sfm800DbRules.DbRulesWrapper.EMessageLevel.DEBUG)
        ' do not run the submitbutton update during several
        ' micro updates ... so that only 1 full update runs
        ' with the setup is complete.
        IsUpdatingSubmitButton = True
        ' HandleClickSelectMachineButton clears the flag itself before its single refresh; the
        ' Finally clears it again in case the handler threw first.
        Try
            HandleClickSelectMachineButton()

            ' This runs after the new controls are visible, so the window resizes to them.
            ResetSizeRules()
        Catch ex As Exception
            My.Application.DbRulesWrapper.LogMessage(ex.ToString, Sfm800DbRules.DbRulesWrapper.EMessageLevel.ERROR)
        Finally
            IsUpdatingSubmitButton = False

            My.Application.DbRulesWrapper.LogMessage("SelectMachineButton_Click: end")
        End Try

    End Sub

    ''' <summary>
    ''' (internal) perform logic for select button
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub HandleClickSelectMachineButton()
        ' This runs while EventData still holds the outgoing machine. StoreHistoryListView and
        ' SaveToProfile key on it, so they must come before the choice.
        My.Application.DbRulesWrapper.LogMessage("HandleClickSelectMachineButton: begin", Sfm800DbRules.DbRulesWrapper.EMessageLevel.DEBUG)
        Try

            ' save values being displayed for the DataItem
            ' before we start over to a new DataItem
            StoreHistoryListView()
            EventData.SaveToProfile(EventData.SaveRuleEnum.Machine)

            ' collect the current machine so that if the user
            ' decides to cancel, we can restore the current
            ' selection
            Dim mtOriginal As MachineTool = EventData.MachineTool
            '
            ' get the machine from the UI
            '
            Dim mt As MachineTool = GlobalData.MyData.MachineTools.Choose(Me, mtOriginal)
            ' Nothing from Choose clears both the machine and the data item, so the data item has
            ' to be picked again.
            If mt Is Nothing Then
                Me.lblMachine.Content = My.Resources.SelectAMachine
                EventData.MachineTool = Nothing
                EventData.DataItem = Nothing
            Else
                Me.lblMachine.Content = mt
                EventData.RecoverFromProfile(mt)
            End If

            ' The controls are rebuilt before the one Submit refresh and before the history list
            ' for the new pair is built.
            UpdateAfterMachineOrDataItemChanged()

            ' ensure the submit button is updated
            IsUpdatingSubmitButton = False
            UpdateSubmitButton()

            SetupHistoryListView()

        Catch ex As Exception
            My.Application.DbRulesWrapper.LogMessage(ex.ToString, Sfm800DbRules.DbRulesWrapper.EMessageLevel.ERROR)
        Finally
            My.Application.DbRulesWrapper.LogMessage("HandleClickSelectMachineButton: end")
        End Try
    End Sub
    ''' <summary>
    ''' Manage what happens when the user clicks the select data item button
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub SelectDataItemButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        My.Application.DbRulesWrapper.LogMessage("SelectDataItemButton_Click: begin", Sfm800DbRules.DbRulesWrapper.EMessageLevel.DEBUG)
        ' do not run the submitbutton update during several
        ' micro updates ... so that only 1 full update runs
        ' with the setup is complete.
        IsUpdatingSubmitButton = True
        ' As for the machine, HandleClickSelectDataItemButton does its own refresh, and the
        ' Finally only clears the flag.
        Try
            Me.HandleClickSelectDataItemButton()

            ResetSizeRules()
            ' This runs even when the same data item was picked again.
            UpdateWarningMessage()
        Catch ex As Exception
            My.Application.DbRulesWrapper.LogMessage(ex.ToString, Sfm800DbRules.DbRulesWrapper.EMessageLevel.ERROR)
        Finally
            ' ensure the submit button is updated
            IsUpdatingSubmitButton = False

            My.Application.DbRulesWrapper.LogMessage("SelectDataItemButton_Click: end")
        End Try
    End Sub

    ''' <summary>
    ''' (internal) manage the logic of what happens when the user clicks the Select Data Item button
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub HandleClickSelectDataItemButton()
        My.Application.DbRulesWrapper.LogMessage("HandleClickSelectDataItemButton: begin", Sfm800DbRules.DbRulesWrapper.EMessageLevel.DEBUG)
        Dim WindowState As Windows.WindowState = Me.WindowState
        Try
            ' save values being displayed for the DataItem
            ' before we start over to a new DataItem
            StoreHistoryListView()

            ' store the new DataItem so that we can retrieve it when
            ' we come back.
            EventData.SaveToProfile(EventData.SaveRuleEnum.DataItem)

            ' the parameters to SelectDataItemButton_Click are the values
            ' that we transferred from the Create tab.
            '
            Dim diOriginal As MachineEvent.DataItem = EventData.DataItem
            ' The Store and SaveToProfile calls above run whatever the user picks, including the
            ' same item.
            Dim di As MachineEvent.DataItem = GlobalData.MyData.DataItems.Choose(Me, diOriginal)
            ' Nothing clears the data item and empties the history list; the entry controls are
            ' not rebuilt here.
            If di Is Nothing Then
                Me.lblDataItem.Content = My.Resources.SelectADataItem
                EventData.DataItem = Nothing
                SetupHistoryListView()
            ElseIf (Not di.Equals(diOriginal)) Then
                Me.lblDataItem.Content = di
                EventData.RecoverFromProfile(di)

                UpdateAfterMachineOrDataItemChanged()

                ' ensure the submit button is updated
                IsUpdatingSubmitButton = False
                UpdateSubmitButton()

                SetupHistoryListView()

                UpdateWarningMessage()
            End If
        Catch ex As Exception
            My.Application.DbRulesWrapper.LogMessage(ex.ToString, Sfm800DbRules.DbRulesWrapper.EMessageLevel.ERROR)
        Finally
            My.Application.DbRulesWrapper.LogMessage("HandleClickSelectDataItemButton: end")
        End Try
    End Sub
    ''' <summary>
    ''' Manage what happens when the user selects the about menu item
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub menuHelpAbout_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        My.Application.DbRulesWrapper.LogMessage("menuHelpAbout_Click: begin", Sfm800DbRules.DbRulesWrapper.EMessageLevel.DEBUG)
        Try
            Dim dlg As New AboutWindow()
            dlg.Owner = Me
            dlg.ShowDialog()
            dlg = Nothing
        Catch ex As Exception
            My.Application.DbRulesWrapper.LogMessage(ex.ToString, Sfm800DbRules.DbRulesWrapper.EMessageLevel.ERROR)
        Finally
            My.Application.DbRulesWrapper.LogMessage("menuHelpAbout_Click: end")
        End Try
    End Sub

    ''' <summary>
    ''' textbox content changed, lost focus, sort of the rethink of 
    ''' Identifer logic
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub IdentifierValueText_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        My.Application.DbRulesWrapper.LogMessage("IdentifierValueText_TextChanged: begin", Sfm800DbRules.DbRulesWrapper.EMessageLevel.DEBUG)
        Try
            If EventData.StripDelimiters(Me.IdentifierValueText) Then
            Else
                ' user selects the DataItem automatically generates the identifer
                ' handler by virtue of the type identifer and is available by
                ' 
                ' store the selection
                Me.SelectedIdentifier(EventData.DataItem) = Me.IdentifierValueText.Text
                ' update the submit button logic
                UpdateSubmitButton()
            End If
        Catch ex As Exception
            My.Application.DbRulesWrapper.LogMessage(ex.ToString, Sfm800DbRules.DbRulesWrapper.EMessageLevel.ERROR)
        Finally
            My.Application.DbRulesWrapper.LogMessage("IdentifierValueText_TextChanged: end")
        End Try
    End Sub
    ''' <summary>
    ''' click the select identifer button, ask the identifer
    ''' handler to interact with the enduser to select a specific
    ''' value for the identifer.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub SelectIdentifierButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        My.Application.DbRulesWrapper.LogMessage("SelectIdentifierButton_Click: begin", Sfm800DbRules.DbRulesWrapper.EMessageLevel.DEBUG)
        Try
            Try

                ' retrieve the current dataItem in competition
                Dim di As MachineEvent.DataItem = EventData.DataItem
                '
                ' grab the interface that prompts the enduser for a specific
                ' identifer object, such as the user, ncfile or, conceivably,
                ' other values like text, normally coming from a picklist. In
                ' this latter case the identifer handler is responsible for
                ' generating the picklist, but it is the identifer handler
                ' that is responsible.
                '
                Dim ihi As MachineEvent.IdentifierHandlerInterface = di.IdentifierHandler
                '
                ' determine if the user has selected the identifer object
                ' earlier and we can allow the enduser to select the same
                ' item next time
                '
                Dim selectedObject As Object = Me.SelectedIdentifier(di)
                '
                ' ask the user to make a selection
                selectedObject = ihi.SelectIdentifierObject(Me, TryCast(selectedObject, MachineEvent.IdentifierObjectInterface), EventData.MachineTool)
                '
                If (selectedObject IsNot Nothing) Then
                    '
                    ' the user successfully made a selection from his point of view
                    '
                    Me.SelectedIdentifier(di) = selectedObject
                    ' The chosen object is shown in the label and the text box is hidden. For
                    ' NcFile and User identifiers, IsValidIdentifier reads the stored object, not
                    ' any text.
                    Me.IdentifierValueLabel.Content = selectedObject
                    Me.IdentifierValueLabel.Visibility = Windows.Visibility.Visible
                    Me.IdentifierValueText.Visibility = Windows.Visibility.Hidden
                End If
            Catch ex As Exception
                ' Any failure, including a missing handler or data item, shows the exception and
                ' then the not-implemented message built from the button's tooltip. The refresh
                ' and the save below still run.
                MessageBox.Show(ex.ToString)
                ButtonNotImplementedYet(TryCast(sender, Button))
            End Try

            ' update the submit button logic
            UpdateSubmitButton()
            ' This is saved even when nothing was chosen.
            EventData.SaveToProfile(EventData.SaveRuleEnum.Identifier)
        Catch ex As Exception
            My.Application.DbRulesWrapper.LogMessage(ex.ToString, Sfm800DbRules.DbRulesWrapper.EMessageLevel.ERROR)
        Finally
            My.Application.DbRulesWrapper.LogMessage("SelectIdentifierButton_Click: end")
        End Try
    End Sub
    ''' <summary>
    ''' somewhat identical to the identifier, this event updates the submit button logic
    ''' if needed as a result of changes by the enduser.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ItemDataTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        My.Application.DbRulesWrapper.LogMessage("ItemDataTextBox_TextChanged: begin", Sfm800DbRules.DbRulesWrapper.EMessageLevel.DEBUG)
        Try
            ' are we updating the buttons as a result of code changes, or real changes by the user?
            If Not EventData.StripDelimiters(Me.ItemDataTextBox) Then
                ' user update a value, so either disable or enable the submit button
                UpdateSubmitButton()
            End If
        Catch ex As Exception
            My.Application.DbRulesWrapper.LogMessage(ex.ToString, Sfm800DbRules.DbRulesWrapper.EMessageLevel.ERROR)
        Finally
            My.Application.DbRulesWrapper.LogMessage("ItemDataTextBox_TextChanged: end")
        End Try
    End Sub
    ''' <summary>
    ''' There are up to two confirmations, both defaulting to Cancel: the warning prompt when
    ''' IsEnabledWarnOnSubmit is set, then the data and file preview. Writing happens only after OK
    ''' on the second.
    ''' </summary>
    Private Sub SubmitButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        My.Application.DbRulesWrapper.LogMessage("SubmitButton_Click: begin", Sfm800DbRules.DbRulesWrapper.EMessageLevel.DEBUG)
        Try
            ' This is the first read of the event time, used for the preview and for both file
            ' names.
            Dim EventTime As DateTime = SelectedDateTime
            Dim strEventData As String = EventData.ToString(EventData.ToStringFormatEnum.Submit, EventTime)

            If IsEnabledWarnOnSubmit Then
                ' convert the displayed warning message to something 
                ' that you can use to ask the user a question about
                ' whether to submit (or not) the event.
                Dim s1 As String = Me.SessionValueWarningTextBlock.Text & vbNewLine & vbNewLine & "Are you sure you want to submit this event?"
                ' For a session value, the question names its role, for example "submit this Close
                ' event?".
                Dim sv As MachineEvent.SessionValue = TryCast(Me.CurrentValue, MachineEvent.SessionValue)
                If sv IsNot Nothing Then
                    s1 = Me.SessionValueWarningTextBlock.Text & vbNewLine & vbNewLine & "Are you sure you want to submit this " & sv.Role.ToString & " event?"
                End If
                Dim s2 As String = "Confirm submit event"
                If EventData.SessionValue IsNot Nothing Then
                    s2 = "Confirm submit event: " & EventData.SessionValue.Description
                End If
                Dim m As MessageBoxResult = MessageBox.Show(s1, s2, MessageBoxButton.OKCancel, MessageBoxImage.Warning, MessageBoxResult.Cancel)
                If m = MessageBoxResult.Cancel Then
                    Return
                End If
            End If

            Try
                ' File names depend on the event time, so they are taken from the time read before
                ' the dialog. After OK, only the data line is rebuilt.
                Dim outputFileName As String = EventData.MachineTool.MdiDataOutputFileName(EventTime)
                Dim signalFileName As String = EventData.MachineTool.MdiDataSignalFileName(EventTime)
                Dim m As MessageBoxResult = MessageBox.Show(String.Format("Machine: {0}" & vbNewLine & "Output File: {1}" & vbNewLine & "Data: {2}", EventData.MachineTool.Name, outputFileName, strEventData), _
                               "Data to submit", _
                               MessageBoxButton.OKCancel, _
                               MessageBoxImage.Question, _
                               MessageBoxResult.Cancel)

                Select Case m
                    Case MessageBoxResult.OK
                        ' if we're OK with this, ensure the time is exactly the same at the time of the submit.
                        EventTime = SelectedDateTime
                        strEventData = EventData.ToString(EventData.ToStringFormatEnum.Submit, EventTime)
                        ' SubmitData throws on any write failure, so the history row, last-action
                        ' text and resets below happen only after both files were written; the
                        ' message box in the Catch reports the failure.
                        SubmitData(strEventData, outputFileName, signalFileName)
                        Me.lblLastAction.Content = "submitted " & Now
                        ' The history row carries the same time as the written line.
                        UpdateHistory(EventTime)

                        ' This moves the selection to the next session value, or clears State
                        ' value data, ready for the next event.
                        UpdateItemDataValueData()
                        DateTimeTextBox.Text = ""
                        ' The next event goes back to the current time, and selecting Current
                        ' hides the time entry controls.
                        SelectedDateTimeRuleId = DateTimeRule.RuleId.Current
                        UpdateWarningMessage()
                    Case MessageBoxResult.Cancel
                        Me.lblLastAction.Content = "cancelled " & Now
                End Select
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Cannot submit data")
            End Try

        Catch ex As Exception
            My.Application.DbRulesWrapper.LogMessage(ex.ToString, Sfm800DbRules.DbRulesWrapper.EMessageLevel.ERROR)
        Finally
            My.Application.DbRulesWrapper.LogMessage("SubmitButton_Click: end")
        End Try

    End Sub
    ''' <summary>
    ''' get the value for the appropriate date to send as the value to the mdidata file
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property SelectedDateTime() As DateTime
        Get
            ' Only the Specified rule, with text that parses to a moment earlier than now, uses
            ' that moment. Unparsable text, or a time one hour ahead, gives DateTime.Now, as does
            ' the Current rule.
            Dim dt As DateTime
            Select Case SelectedDateTimeRuleId
                Case DateTimeRule.RuleId.Specified
                    dt = DateTime.Now
                    If (DateTime.TryParse(DateTimeTextBox.Text, dt)) Then
                        If (dt.CompareTo(DateTime.Now) < 0) Then
                            Return dt
                        End If
                    End If
            End Select
            Return DateTime.Now
        End Get
    End Property
    ''' <summary>
    ''' actually submit the data and the "mdidata.dbo" file name; the file name depends not only
    ''' on the machine but also on the date submitted
    ''' </summary>
    ''' <param name="data">content of mdidata and associated table data, all with same timestamp</param>
    ''' <param name="outputFileName">file name for mdidata table</param>
    ''' <remarks></remarks>
    Private Sub SubmitData(ByVal data As String, ByVal outputFileName As String, ByVal signalFileName As String)

        ' The data file is written first, and the signal file only after the data file succeeded,
        ' so the signal never appears without the data. Both writers overwrite (append False), so
        ' each submit replaces the files' content instead of adding a line.
        Dim blnOutputFileSuccess As Boolean = False
        ' open up the specific output file and write with it.
        Try

            Debug.Print("Output file: " & outputFileName)
            Debug.Print(data)
            ' StreamWriter without an explicit encoding writes UTF-8 without a byte order mark.
            Using f As New System.IO.StreamWriter(outputFileName, False)
                f.WriteLine(data)
            End Using

            blnOutputFileSuccess = True
        Catch ex As Exception
            ' could not write to special output file
            Throw New ApplicationException(String.Format("Cannot open output file '{0}'" & vbNewLine & "to save data '{1}'", outputFileName, data))
        End Try

        If blnOutputFileSuccess Then
            ' open up the signal file and generate a cr/lf to signal another process
            ' to start work immediately
            Try
                Debug.Print("Signal file: " & signalFileName)
                Using f As New System.IO.StreamWriter(signalFileName, False)
                    ' WriteLine(vbNewLine) writes vbNewLine plus its own line terminator, two line
                    ' breaks in all.
                    f.WriteLine(vbNewLine)
                End Using
            Catch ex As Exception
                ' could not write to special output file
                Throw New ApplicationException(String.Format("Cannot open signal file '{0}'", signalFileName))
            End Try
        End If
    End Sub
    ''' <summary>
    ''' FunctionNotImplementedYet is formatted with the button's tooltip; a Nothing button shows
    ''' nothing.
    ''' </summary>
    Private Sub ButtonNotImplementedYet(ByVal btn As Button)
        If Not btn Is Nothing Then
            MessageBox.Show(Me, String.Format(My.Resources.FunctionNotImplementedYet, btn.ToolTip.ToString))
        End If
    End Sub
#Region "Create Tab Submit Button"
    Private Property IsUpdatingSubmitButton() As Boolean
        Get
            Return _isUpdatingSubmitButton
        End Get
        Set(ByVal value As Boolean)
            _isUpdatingSubmitButton = value
        End Set
    End Property
    ''' <summary>
    ''' This is the central refresh of Submit, of the preview text and, through the IsValid
    ''' properties, of EventData itself. It returns at once while IsUpdatingSubmitButton is set.
    ''' Callers that change several controls set the flag, make their changes, clear it and then
    ''' call this once.
    ''' </summary>
    Private Sub UpdateSubmitButton()

        If (IsUpdatingSubmitButton) Then
            Return
        End If
        ' starts automatically false ... we hope at the moment
        ' but we need to rerun this at the end if we find one
        ' that needs to be enabled.
        IsUpdatingSubmitButton = True

        Try
            ' VB And does not short-circuit, so every IsValid property below runs on each pass,
            ' even after one has failed. Those properties are not pure: they clear and refill
            ' EventData.IdentifierObject, IdentifierText, ItemData, SessionValue, StateValue and
            ' ValueData from the controls. The preview and the submitted line are built from what
            ' they leave there.
            Dim IsEnabled As Boolean = IsValidMachineTool

            ' how much of the screen needs to be updated
            SubmitButton.IsEnabled = IsEnabled And IsValidDataItemContent And IsValidIdentifier And IsValidItemData And IsValidValue And IsValidDateTime

            ' The preview appears as soon as a machine is chosen, even while Submit stays
            ' disabled, and it always uses the current time rather than the chosen time rule.
            If IsEnabled Then
                ResultText.Text = EventData.ToString(EventData.ToStringFormatEnum.Preview, Now)
                ResultLabel.Visibility = Windows.Visibility.Visible
                ResultText.Visibility = Windows.Visibility.Visible
            Else
                ResultLabel.Visibility = Windows.Visibility.Hidden
                ResultText.Visibility = Windows.Visibility.Hidden
            End If
        Catch ex As Exception
            SubmitButton.IsEnabled = False
            My.Application.DbRulesWrapper.LogMessage(ex.ToString, Sfm800DbRules.DbRulesWrapper.EMessageLevel.ERROR)
        End Try
        ' After the Catch above, a failing IsValid property leaves Submit disabled. The flag is
        ' still cleared here, so later refreshes are not blocked.
        IsUpdatingSubmitButton = False
    End Sub

    Private ReadOnly Property IsValidMachineTool() As Boolean
        Get
            Return (EventData.MachineTool IsNot Nothing)
        End Get
    End Property
    Private ReadOnly Property IsValidDataItemContent() As Boolean
        Get
            Return (EventData.DataItem IsNot Nothing)
        End Get
    End Property
    ''' <summary>
    ''' IdentifierObject and IdentifierText are cleared before testing, so after every refresh they
    ''' hold only what the current controls provide. NcFile and User identifiers are valid only when
    ''' SelectedIdentifier holds an object of that type; typed text never satisfies them. Any other
    ''' type takes the picklist item's Value, the picklist text or the trimmed text box, and is
    ''' valid when that is not empty. A data item that needs no identifier is valid, with both
    ''' fields left cleared.
    ''' </summary>
    Private ReadOnly Property IsValidIdentifier() As Boolean
        Get
            ' initialize
            ' results
            EventData.IdentifierObject = Nothing
            EventData.IdentifierText = ""
            '
            Dim di As MachineEvent.DataItem = EventData.DataItem
            If (di IsNot Nothing) Then
                If (di.RequiresIdentifier = False) Then
                    Return True
                Else
                    Select Case di.IdentifierObjectTypeId
                        Case MachineEvent.IdentifierObjectInterface.TypeIdEnum.NcFile
                            EventData.IdentifierObject = TryCast(Me.SelectedIdentifier(di), NcFile)
                            Return EventData.IdentifierObject IsNot Nothing
                        Case MachineEvent.IdentifierObjectInterface.TypeIdEnum.User
                            EventData.IdentifierObject = TryCast(Me.SelectedIdentifier(di), User)
                            Return EventData.IdentifierObject IsNot Nothing
                        Case Else
                            If (IdentifierPicklistComboBox.Visibility = Windows.Visibility.Visible) Then
                                Dim pv As MachineEvent.PicklistValue = TryCast(IdentifierPicklistComboBox.SelectedItem, MachineEvent.PicklistValue)
                                If (pv IsNot Nothing) Then
                                    EventData.IdentifierText = pv.Value
                                Else
                                    EventData.IdentifierText = IdentifierPicklistComboBox.Text
                                End If
                            Else
                                EventData.IdentifierText = IdentifierValueText.Text.Trim
                            End If
                            Return (EventData.IdentifierText.Length > 0)
                    End Select
                End If
            End If
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Parsing uses the current culture. For a Double item "3.5" is stored as 3.5; for an Int32
    ''' item the same text fails. A failed parse returns False without touching EventData.ItemData,
    ''' which keeps its last good value. Any other type stores the text and needs at least one
    ''' character.
    ''' </summary>
    Private ReadOnly Property IsValidItemData() As Boolean
        Get
            ' initialize results
            Dim s As String = SelectedItemData
            Dim f As Double
            Dim blnReturnValue As Boolean = False
            Dim di As MachineEvent.DataItem = EventData.DataItem
            If (di IsNot Nothing) Then
                If (di.HasItemData = False) Then
                    Return True
                Else
                    Select Case di.ItemDataTypeId
                        Case MachineEvent.DataItem.ItemDataTypeIdEnum.Double
                            f = 0

                            If Double.TryParse(s, f) Then
                                EventData.ItemData = f
                                Return True
                            Else

                            End If
                        Case MachineEvent.DataItem.ItemDataTypeIdEnum.Int32
                            Dim i As Integer = 0

                            If Integer.TryParse(s, i) Then
                                EventData.ItemData = i
                                Return True
                            Else

                            End If
                        Case Else
                            EventData.ItemData = s
                            If EventData.ItemData.ToString.Length > 0 Then
                                Return True
                            End If
                    End Select
                End If
            End If
            Return False
        End Get
    End Property
    ''' <summary>
    ''' SessionValue, StateValue and ValueData are cleared first and refilled only by the matching
    ''' branch, so a State item leaves SessionValue as Nothing, and the reverse. Generic and other
    ''' value types need no value and are always valid.
    ''' </summary>
    Private ReadOnly Property IsValidValue() As Boolean
        Get
            ' assume as early as possible that we are not valid
            Dim FoundValidContent As Boolean = False
            Dim di As MachineEvent.DataItem = EventData.DataItem
            EventData.SessionValue = Nothing
            EventData.StateValue = Nothing
            EventData.ValueData = Nothing

            If (di IsNot Nothing) Then
                Select Case di.ValueTypeId
                    Case MachineEvent.MdiValue.ValueTypeIdEnum.Session
                        Return IsValidSessionValue
                    Case MachineEvent.MdiValue.ValueTypeIdEnum.State
                        Return IsValidStateValue
                    Case Else
                        Return True
                End Select
            Else
            End If
            Return False
        End Get
    End Property
    ''' <summary>
    ''' This is valid only when the selected node is a leaf that carries a SessionValue. Role group
    ''' nodes carry the RoleEnum as header, so selecting a group makes the entry invalid.
    ''' </summary>
    Private ReadOnly Property IsValidSessionValue() As Boolean
        Get
            Dim tvi As TreeViewItem = TryCast(SessionValueTreeView.SelectedItem, TreeViewItem)
            If tvi Is Nothing Then
                Return False
            End If

            Dim sv As MachineEvent.SessionValue = TryCast(tvi.Header, MachineEvent.SessionValue)
            If sv Is Nothing Then
                Return False
            End If

            EventData.SessionValue = sv
            Return Me.IsValidValueData(sv)
        End Get
    End Property
    Private ReadOnly Property IsValidStateValue() As Boolean
        Get
            Dim tvi As TreeViewItem = TryCast(StateValueTreeView.SelectedItem, TreeViewItem)
            If tvi Is Nothing Then
                Return False
            End If

            Dim sv As MachineEvent.StateValue = TryCast(tvi.Header, MachineEvent.StateValue)
            If sv Is Nothing Then
                Return False
            End If
            EventData.StateValue = sv
            Return Me.IsValidValueData(sv)
        End Get
    End Property
    ''' <summary>
    ''' A value without data is valid and leaves ValueData as Nothing. With a picklist, the selected
    ''' item's Value wins, else the untrimmed picklist text; without one, the text box is trimmed.
    ''' The text is then parsed per DataTypeId with the current culture, and any non-numeric type
    ''' only needs a non-empty string.
    ''' </summary>
    Private ReadOnly Property IsValidValueData(ByVal v As MachineEvent.ValueBase) As Boolean
        Get
            Dim p As MachineEvent.Picklist
            Dim s As String = ValueDataTextBox.Text.Trim

            If v Is Nothing Then
                Return False
            End If
            If (v.HasData = False) Then
                Return True
            End If

            ' determine if we have a picklist or other special circumstances
            p = v.DataValuePicklistSelection.SelectedPicklist
            If p IsNot Nothing Then
                ' if we have a picklist, retrieve or determine the value
                ' that has been selected and return this as the string value
                Dim picks As MachineEvent.PicklistValue = TryCast(ValueDataPicklistComboBox.SelectedItem, MachineEvent.PicklistValue)
                ' Editable picklist text that matches no entry still counts, and is parsed like
                ' typed text.
                If picks Is Nothing Then
                    s = ValueDataPicklistComboBox.Text
                Else
                    s = picks.Value
                End If
            End If

            Select Case v.DataTypeId
                Case MachineEvent.ValueBase.ValueDataTypeIdEnum.Double
                    Dim f As Double = 0

                    If Double.TryParse(s, f) Then
                        EventData.ValueData = f
                        Return True
                    Else

                    End If
                Case MachineEvent.ValueBase.ValueDataTypeIdEnum.Int32
                    Dim i As Integer = 0

                    If Integer.TryParse(s, i) Then
                        EventData.ValueData = i
                        Return True
                    Else

                    End If
                Case Else
                    EventData.ValueData = s
                    Return EventData.ValueData.ToString.Length > 0
            End Select
            Return False
        End Get
    End Property
#End Region
#End Region
#Region "Create Tab Update"
    ''' <summary>
    ''' False maps to Hidden, not Collapsed, so the control keeps its layout space.
    ''' </summary>
    Private Function BooleanToVisibility(blnValue As Boolean) As Windows.Visibility
        If blnValue Then
            Return Windows.Visibility.Visible
        End If
        Return Windows.Visibility.Hidden
    End Function
    ''' <summary>
    ''' after a change in the machine and/or dataitem, update the create
    ''' tab and also the various data controls that will display the
    ''' history associated with this particular combination of values.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateAfterMachineOrDataItemChanged()
        ' ResetSizeRules runs after UpdateCreateTab, so the sizing sees the final visibility.
        UpdateCreateTab()
        ResetSizeRules()
    End Sub
    ''' <summary>
    ''' update the various controls of the create tab based on
    ''' the currently saved consideration that has selected a
    ''' specific machine and dataitem.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateCreateTab()

        ' The EventData values captured below decide the defaults shown. Every value type branch
        ' starts from the full visibility reset.
        Dim di As MachineEvent.DataItem = EventData.DataItem
        If di Is Nothing Then
            Me.lblDataItem.Content = My.Resources.SelectADataItem
            Me.lblItemType.Content = ""
            Me.lblUtilizationRole.Content = ""
            UpdateDataEntryItemsResetVisibility()
        Else
            ' preserve information unique to the current value being
            ' considered for entry so that later we can check if we're
            ' recovering the same value to determine if this is still
            ' the best default value
            Dim mdiIdentifierObject As MachineEvent.IdentifierObjectInterface = EventData.IdentifierObject
            ' The control updates below can raise change events whose handlers call
            ' UpdateSubmitButton. When the update flag is clear, that refresh rewrites these
            ' EventData fields from half-built controls, so they are captured here and written
            ' back once the controls are rebuilt.
            Dim strIdentifierText As String = EventData.IdentifierText
            Dim itemData As Object = EventData.ItemData

            ' for follow-on processing, determine if we're
            ' dealing with a situation in which identifiers
            ' are not represented by an identifier object
            ' but represented by text instead
            Dim IsIdentifierRequired As Boolean = (di IsNot Nothing) AndAlso (di.RequiresIdentifier)
            ' IsIdentifierAnObject is True only for the NcFile and User type ids.
            ' Those identifiers are objects shown in IdentifierValueLabel; every other type is
            ' typed text or a picklist entry.
            Dim IsIdentifierAnObject As Boolean = False
            If IsIdentifierRequired Then
                Select Case di.IdentifierObjectTypeId
                    Case MachineEvent.IdentifierObjectInterface.TypeIdEnum.NcFile, _
                        MachineEvent.IdentifierObjectInterface.TypeIdEnum.User
                        IsIdentifierAnObject = True
                End Select
            End If
            '
            ' update presentation based on the change in the DataItem to the
            ' UI.
            '
            Me.lblDataItem.Content = di
            Me.lblItemType.Content = di.ValueTypeId
            Me.lblUtilizationRole.Content = di.UtilizationRoleDescription

            ' IdentifierValueText, IdentifierPicklistComboBox and IdentifierValueLabel share row 3
            ' column 1, and the session and state tree views share row 5, so which one shows
            ' depends entirely on the visibility set below.
            Select Case di.ValueTypeId
                Case MachineEvent.MdiValue.ValueTypeIdEnum.Generic
                    UpdateDataEntryItemsGeneric(di)
                Case MachineEvent.MdiValue.ValueTypeIdEnum.Session
                    UpdateDataEntryItemsSession(di)
                Case MachineEvent.MdiValue.ValueTypeIdEnum.State
                    UpdateDataEntryItemsState(di)
                Case Else
                    UpdateDataEntryItemsResetVisibility()
            End Select

            ' This puts the captured values back over anything the rebuilt controls wrote in the
            ' meantime.
            Me.EventData.IdentifierObject = mdiIdentifierObject
            Me.EventData.IdentifierText = strIdentifierText
            Me.EventData.ItemData = itemData

            ' do this section of coding only if we need one
            ' and set it to the previous value
            If IsIdentifierRequired Then
                If IsIdentifierAnObject Then
                    ' For object identifiers, the restored object becomes the remembered selection
                    ' for this data item and for its type id.
                    Me.SelectedIdentifier(di) = EventData.IdentifierObject
                    Me.IdentifierValueLabel.Content = SelectedIdentifier(di)

                    Me.IdentifierValueLabel.Visibility = Windows.Visibility.Visible
                    Me.IdentifierPicklistComboBox.Visibility = Windows.Visibility.Hidden
                    Me.IdentifierValueText.Visibility = Windows.Visibility.Hidden
                Else
                    ' With no object, the text goes to the plain text box unless the data item has
                    ' a selected picklist; in that case the combo box is filled and given the
                    ' stored text.
                    If mdiIdentifierObject Is Nothing Then
                        Dim pl As MachineEvent.PicklistSelection = EventData.DataItem.PicklistSelectionIdentifer
                        If (pl Is Nothing) OrElse (pl.SelectedPicklist Is Nothing) Then
                            Me.SelectedIdentifier(di) = EventData.IdentifierText
                            Me.IdentifierValueText.Text = Me.SelectedIdentifier(di)

                            Me.IdentifierValueText.Visibility = Windows.Visibility.Visible
                            Me.IdentifierPicklistComboBox.Visibility = Windows.Visibility.Hidden
                            Me.IdentifierValueLabel.Visibility = Windows.Visibility.Hidden
                        Else
                            Me.IdentifierValueText.Visibility = Windows.Visibility.Hidden
                            Me.IdentifierPicklistComboBox.Visibility = Windows.Visibility.Visible
                            Me.IdentifierValueLabel.Visibility = Windows.Visibility.Hidden

                            FillPicklistComboBox(pl.SelectedPicklist, Me.IdentifierPicklistComboBox)
                            ' The editable combo box shows the stored text even when it matches no
                            ' list entry.
                            Me.IdentifierPicklistComboBox.Text = strIdentifierText
                        End If
                    Else
                        Me.SelectedIdentifier(di) = EventData.IdentifierObject
                        Me.IdentifierValueLabel.Content = SelectedIdentifier(di)

                        Me.IdentifierValueLabel.Visibility = Windows.Visibility.Visible
                        Me.IdentifierPicklistComboBox.Visibility = Windows.Visibility.Hidden
                    End If
                End If
            Else
                Me.IdentifierValueText.Visibility = Windows.Visibility.Hidden
                Me.IdentifierPicklistComboBox.Visibility = Windows.Visibility.Hidden
                Me.IdentifierValueLabel.Visibility = Windows.Visibility.Hidden
            End If

            ' The job number takes precedence: when a data item needs both, only the job number is
            ' filled here.
            If di.RequiresJobNumber Then
                Dim pl As MachineEvent.PicklistSelection = EventData.DataItem.PicklistSelectionJobNumber
                If (pl Is Nothing) OrElse (pl.SelectedPicklist Is Nothing) Then
                    Me.JobNumberTextBox.Text = EventData.JobNumber
                Else
                    FillPicklistComboBox(pl.SelectedPicklist, Me.JobNumberPicklistComboBox)
                    Me.JobNumberPicklistComboBox.Text = EventData.JobNumber
                End If
            ElseIf di.RequiresCycleTime Then
                Me.CycleTimeValueTextBox.Text = EventData.CycleTime.ToString
            End If

            ' Item data uses the picklist combo box only when a picklist is actually selected.
            ' Otherwise the text box gets the stored value, or an empty string.
            If di.HasItemData Then
                Dim pl As MachineEvent.PicklistSelection = EventData.DataItem.PicklistSelectionItemData
                If (pl Is Nothing) OrElse (pl.SelectedPicklist Is Nothing) Then
                    Me.ItemDataPicklistComboBox.Visibility = Windows.Visibility.Hidden
                    Me.ItemDataTextBox.Visibility = Windows.Visibility.Visible
                    If EventData.ItemData IsNot Nothing Then
                        Me.SelectedItemData = EventData.ItemData.ToString
                    Else
                        Me.SelectedItemData = ""
                    End If
                Else
                    Me.ItemDataTextBox.Visibility = Windows.Visibility.Hidden
                    Me.ItemDataPicklistComboBox.Visibility = Windows.Visibility.Visible
                    FillPicklistComboBox(pl.SelectedPicklist, Me.ItemDataPicklistComboBox)
                    Me.ItemDataPicklistComboBox.Text = If(itemData Is Nothing, "", itemData.ToString)
                End If

            End If
        End If

        ' This runs last, so the warning reflects the rebuilt session selection and the newly
        ' chosen data item.
        UpdateWarningMessage()
    End Sub
    Private ReadOnly Property IsValidForEdit() As Boolean
        Get
            Dim di As MachineEvent.DataItem = EventData.DataItem
            Dim mt As MachineTool = EventData.MachineTool

            If di Is Nothing Then
                Return False
            Else
            End If

            If (di.ValueTypeId <> MachineEvent.MdiValue.ValueTypeIdEnum.Session) Then
                ' only Session values indicate the earlier data entered
                ' was used as a marker for another session
                Return False
            End If

            If mt Is Nothing Then
                Return False
            End If

            If (di.UtilizationRoleId <> MachineEvent.DataItem.UtilizationRoleIdEnum.Production) Then
                Return False
            End If

            Return True
        End Get
    End Property
    ''' <summary>
    ''' Nothing happens when either argument is Nothing. The combo box is cleared first, so repeated
    ''' calls do not duplicate entries, and Refresh runs before the entries are read.
    ''' </summary>
    Private Sub FillPicklistComboBox(ByVal pl As MachineEvent.Picklist, ByVal cbo As ComboBox)
        If pl Is Nothing Then
            Return
        End If

        If cbo Is Nothing Then
            Return
        End If

        ' clear the current list from the control
        cbo.Items.Clear()
        ' important to force UI updates.
        pl.Refresh()
        ' add members into the control
        ' display of the newly revamped data
        For Each st As MachineEvent.PicklistValue In pl
            cbo.Items.Add(st)
        Next
    End Sub
#Region "Date Entry UI Preparation"
    ''' <summary>
    ''' resets all visibility of date entry elements on the create tab.
    ''' </summary>
    ''' <remarks>side effect: changes visiblity of data entry items</remarks>
    Private Sub UpdateDataEntryItemsResetVisibility()
        ' set identifier object elements
        Me.IdentifierLabel.Visibility = Windows.Visibility.Hidden
        ' Collapsed takes the identifier text box, the identifier label and both tree views out of
        ' the layout, while Hidden keeps the space of the others reserved. With SizeToContent,
        ' this decides how far the window can shrink.
        Me.IdentifierValueText.Visibility = Windows.Visibility.Collapsed
        Me.IdentifierValueLabel.Visibility = Windows.Visibility.Collapsed
        Me.IdentifierPicklistComboBox.Visibility = Windows.Visibility.Hidden
        Me.SelectIdentifierButton.Visibility = Windows.Visibility.Hidden
        ' set the item data (values associated with the status or state)
        Me.ItemDataLabel.Visibility = Windows.Visibility.Hidden
        Me.ItemDataTextBox.Visibility = Windows.Visibility.Hidden
        Me.ItemDataPicklistComboBox.Visibility = Windows.Visibility.Hidden
        ' set the session value
        Me.SessionValueLabel.Visibility = Windows.Visibility.Hidden
        Me.SessionValueTreeView.Visibility = Windows.Visibility.Collapsed
        ' set the state value
        Me.StateValueLabel.Visibility = Windows.Visibility.Hidden
        Me.StateValueTreeView.Visibility = Windows.Visibility.Collapsed
        ' set the value data (values associated with the value data)
        Me.ValueDataLabel.Visibility = Windows.Visibility.Hidden
        Me.ValueDataTextBox.Visibility = Windows.Visibility.Hidden
        Me.ValueDataPicklistComboBox.Visibility = Windows.Visibility.Hidden
    End Sub
    ''' <summary>
    ''' display of a generic value - like data collection events with minimal information
    ''' </summary>
    ''' <param name="di"></param>
    ''' <remarks></remarks>
    Private Sub UpdateDataEntryItemsGeneric(ByVal di As MachineEvent.DataItem)
        ' don't display the value if information has been returned, but
        ' allow consistency in display of other controls
        UpdateDataEntryItemsResetVisibility()
        ' Generic items show only the identifier and item data; the value controls stay hidden
        ' from the reset.
        UpdateDataEntryItemsIdentifier(di)
    End Sub
    Private Sub UpdateDataEntryItemsSession(ByVal di As MachineEvent.DataItem)

        UpdateDataEntryItemsResetVisibility()

        UpdateDataEntryItemsIdentifier(di)

        UpdateDataEntryItemsSessionValues(di)
    End Sub
    Private Sub UpdateDataEntryItemsState(ByVal di As MachineEvent.DataItem)

        UpdateDataEntryItemsResetVisibility()

        UpdateDataEntryItemsIdentifier(di)

        UpdateDataEntryItemsStateValues(di)

    End Sub
    ''' <summary>
    ''' all complications in display of the identifier portion fo the screen where the
    ''' identifier has to be select through an identifer handler
    ''' </summary>
    ''' <param name="di"></param>
    ''' <remarks></remarks>
    Private Sub UpdateDataEntryItemsIdentifier(ByVal di As MachineEvent.DataItem)

        ' initialize
        Dim IsIdentifierRequired As Boolean = (di IsNot Nothing) AndAlso (di.RequiresIdentifier = True)
        ' Text entry (IdentifierLabel and IdentifierValueText) is shown only when an identifier is
        ' required and there is no IdentifierHandler. With a handler, the value label and the
        ' Select button are shown instead. The item data controls follow HasItemData.
        Dim HasIdentifierHandler As Boolean = (IsIdentifierRequired) AndAlso (di.IdentifierHandler IsNot Nothing)
        Dim IsAnItemDataDataItem As Boolean = (di IsNot Nothing) AndAlso (di.HasItemData = True)

        ' set identifier object elements
        Me.IdentifierLabel.Visibility = BooleanToVisibility(IsIdentifierRequired AndAlso Not HasIdentifierHandler)
        Me.IdentifierValueText.Visibility = BooleanToVisibility(IsIdentifierRequired AndAlso Not HasIdentifierHandler)
        Me.IdentifierValueLabel.Visibility = BooleanToVisibility(HasIdentifierHandler)
        Me.SelectIdentifierButton.Visibility = Me.IdentifierValueLabel.Visibility

        ' originally the label was set to 75, we'll use this as the starting place
        Me.IdentifierLabel.Content = ""
        ' Width goes to MinWidth and then back to NaN (auto), so the label resizes to its new
        ' caption and never drops below the MinWidth of 75 set in the markup.
        Me.IdentifierLabel.Width = Me.IdentifierLabel.MinWidth
        Me.IdentifierLabel.Width = Double.NaN

        ' update the other controls if the handler and the data item requires identifiers
        If IsIdentifierRequired AndAlso Not HasIdentifierHandler Then
            Me.IdentifierLabel.Content = FormatLabelAppendColon(di.IdentifierName)
        End If

        If HasIdentifierHandler Then
            Me.SelectIdentifierButton.Content = di.IdentifierHandler.SelectButtonCaption
            Me.SelectIdentifierButton.ToolTip = di.IdentifierHandler.SelectButtonTooltip
            Me.SelectIdentifierButton.Visibility = Windows.Visibility.Visible
            Me.IdentifierValueLabel.Content = Me.SelectedIdentifier(di)
        Else
            Me.SelectIdentifierButton.Visibility = Windows.Visibility.Hidden
            ' Assigning Text raises IdentifierValueText_TextChanged when the text differs. That
            ' handler writes the value back through SelectedIdentifier and may refresh Submit.
            Me.IdentifierValueText.Text = Me.SelectedIdentifier(di)
        End If

        ' set the item associated with the status or state (values/states)
        Me.ItemDataLabel.Visibility = BooleanToVisibility(IsAnItemDataDataItem)
        Me.ItemDataTextBox.Visibility = Me.ItemDataLabel.Visibility
        Me.ItemDataLabel.Content = ""
        Me.ItemDataLabel.Width = Me.ItemDataLabel.MinWidth
        Me.ItemDataLabel.Width = Double.NaN

        If IsAnItemDataDataItem Then
            ' For example, the description "Temperature" and the type text "Double" give
            ' "Temperature (Double):".
            Me.ItemDataLabel.Content = FormatLabelAppendColon(String.Format("{0} {1}", di.ItemDataDescription, FormatLabelWrapInParentheses(di.ItemDataTypeIdToString)))
        End If
    End Sub
    ''' <summary>
    ''' The text is trimmed and a colon is appended unless it already ends with one: " Job " becomes
    ''' "Job:", and "Job:" stays as it is. A blank caption trims to an empty string, on which Last
    ''' throws, so callers must pass non-blank text.
    ''' </summary>
    Private Function FormatLabelAppendColon(ByVal rawContent As String) As String
        Dim s As String = rawContent.Trim
        If s.Last = ":"c Then
            Return s
        End If
        Return s & ":"
    End Function
    ''' <summary>
    ''' " mm " becomes "(mm)", and blank text gives "()".
    ''' </summary>
    Private Function FormatLabelWrapInParentheses(ByVal rawContent As String) As String
        Dim s As String = rawContent.Trim
        Return String.Format("({0})", s)
    End Function
    ''' <summary>
    ''' This rebuilds the session tree for the data item and picks the selection. When EventData has
    ''' no session value yet, Quality items default to the default Close value and all other items
    ''' to the default Open value; the first match in SessionList order wins.
    ''' </summary>
    Private Sub UpdateDataEntryItemsSessionValues(ByVal di As MachineEvent.DataItem)
        Dim sv As MachineEvent.SessionValue = EventData.SessionValue
        Dim dataCurrent As Object = EventData.ValueData
        '
        ' determine if we lost the current session value when we
        ' changed the data item and if so, then select the appropriate
        ' one based on the current utilization type
        '
        If di Is Nothing Then
            Return
        End If
        Dim sl As MachineEvent.SessionList = di.SessionList
        If sl Is Nothing Then
            Return
        End If

        ' update divider data here for the moment ...
        sl.Values.Refresh()

        If sv Is Nothing Then
            For Each svValue As MachineEvent.SessionValue In sl.Values
                Select Case di.UtilizationRoleId
                    Case MachineEvent.DataItem.UtilizationRoleIdEnum.Quality
                        If (svValue.Role = MachineEvent.SessionValue.RoleEnum.Close AndAlso _
                            svValue.IsDefault = True) Then
                            sv = svValue
                            Exit For
                        End If
                    Case Else
                        If (svValue.Role = MachineEvent.SessionValue.RoleEnum.Open AndAlso _
                            svValue.IsDefault = True) Then
                            ' update the treeview
                            sv = svValue
                            Exit For
                        End If
                End Select
            Next
        End If

        With Me.SessionValueTreeView
            Dim tviRole As TreeViewItem

            .Items.Clear()
            Dim roles As New MachineEvent.SessionValueRoles
            For Each thisRole As MachineEvent.SessionValue.RoleEnum In roles
                tviRole = Nothing

                ' Quality items list their Close values flat at the top level and mark each one
                ' selected in turn. Other roles are left out, and the remembered value is not used
                ' to choose.
                Select Case di.UtilizationRoleId
                    Case MachineEvent.DataItem.UtilizationRoleIdEnum.Quality
                        ' special unique case where OPEN and CLOSE values
                        ' are both represented by CLOSE values
                        For Each svValue As MachineEvent.SessionValue In sl.Values
                            If (svValue.Role = thisRole) Then
                                Select Case svValue.Role
                                    Case MachineEvent.SessionValue.RoleEnum.Close
                                        Dim tvi As New TreeViewItem
                                        tvi.Header = svValue
                                        .Items.Add(tvi)
                                        tvi.IsSelected = True
                                End Select
                            End If
                        Next

                    Case Else
                        ' Other utilization roles get one expanded group node per role, in
                        ' SessionValueRoles order, with the values underneath. A role with no
                        ' values gets no group.
                        For Each svValue As MachineEvent.SessionValue In sl.Values
                            If (svValue.Role = thisRole) Then
                                If tviRole Is Nothing Then
                                    tviRole = New TreeViewItem
                                    tviRole.Header = thisRole
                                    .Items.Add(tviRole)
                                End If

                                Dim tvi As New TreeViewItem
                                tvi.Header = svValue
                                tviRole.Items.Add(tvi)

                                If svValue.Equals(sv) Then
                                    tvi.IsSelected = True
                                End If
                            End If
                        Next
                End Select

                If tviRole IsNot Nothing Then
                    tviRole.IsExpanded = True
                End If
            Next

            ' The tree and its label are shown only when there is more than one top-level node.
            ' For example, a list holding only Open values forms one group and stays hidden.
            If .Items.Count > 1 Then
                Me.SessionValueLabel.Visibility = Windows.Visibility.Visible
                Me.SessionValueTreeView.Visibility = Windows.Visibility.Visible
            Else
                Me.SessionValueLabel.Visibility = Windows.Visibility.Hidden
                Me.SessionValueTreeView.Visibility = Windows.Visibility.Hidden
            End If
        End With

        ' This passes the ValueData captured at the top, before the tree rebuild could raise
        ' selection events.
        Me.UpdateDataEntryItemsValueData(sv, dataCurrent)
        UpdateWarningMessage()
    End Sub
    ''' <summary>
    ''' State values are a flat list, always shown when the data item has a StateList, with the
    ''' remembered StateValue reselected by Equals.
    ''' </summary>
    Private Sub UpdateDataEntryItemsStateValues(ByVal di As MachineEvent.DataItem)
        Dim sv As MachineEvent.StateValue = EventData.StateValue
        Dim dataCurrent As Object = EventData.ValueData

        If di Is Nothing Then
            Return
        End If
        Dim sl As MachineEvent.StateList = di.StateList
        If sl Is Nothing Then
            Return
        End If


        ' update divider data here for the moment ...
        sl.Values.Refresh()

        ' the state values are fundamentally different from the session
        ' values
        With Me.StateValueLabel
            .Visibility = Windows.Visibility.Visible
        End With
        With Me.StateValueTreeView
            .Visibility = Windows.Visibility.Visible

            Dim tvi As TreeViewItem

            .Items.Clear()
            For Each svValue As MachineEvent.StateValue In sl.Values
                tvi = New TreeViewItem
                tvi.Header = svValue
                .Items.Add(tvi)

                If svValue.Equals(sv) Then
                    tvi.IsSelected = True
                End If
            Next

        End With
        Me.UpdateDataEntryItemsValueData(sv, dataCurrent)

        ' state values are not unique by setup ... you can always select and set
        ' a state value ... not like a session
    End Sub
    ''' <summary>
    ''' Every value-data control is reset first. Then either the text box shows, or, when the value
    ''' has a selected picklist, the combo box is filled from it. Finally thisData is restored.
    ''' Unlike FillPicklistComboBox, the picklist is not refreshed here.
    ''' </summary>
    Private Sub UpdateDataEntryItemsValueData(ByVal thisValue As MachineEvent.ValueBase, ByVal thisData As Object)

        Dim IsUsingPicklist As Boolean = False

        Dim pl As MachineEvent.Picklist = Nothing
        Dim pls As MachineEvent.PicklistSelection
        Dim plv As MachineEvent.PicklistValue

        ' update enduser on the state of this data item
        Me.ValueDataLabel.Visibility = Windows.Visibility.Hidden
        Me.ValueDataLabel.Content = ""
        Me.ValueDataLabel.Width = Me.ValueDataLabel.MinWidth
        Me.ValueDataLabel.Width = Double.NaN
        Me.ValueDataTextBox.Text = ""
        Me.ValueDataTextBox.Visibility = Windows.Visibility.Hidden
        Me.ValueDataPicklistComboBox.Items.Clear()
        Me.ValueDataPicklistComboBox.Visibility = Windows.Visibility.Hidden

        If (thisValue IsNot Nothing) AndAlso (thisValue.HasData) Then
            Me.ValueDataLabel.Content = FormatLabelAppendColon(String.Format("{0} {1}", thisValue.DataDescription, FormatLabelWrapInParentheses(thisValue.DataTypeIdToString)))
            Me.ValueDataLabel.Visibility = Windows.Visibility.Visible
            IsUsingPicklist = False

            pls = thisValue.DataValuePicklistSelection
            If Not pls Is Nothing Then
                pl = pls.SelectedPicklist
            End If
            If pl Is Nothing Then
                Me.ValueDataTextBox.Visibility = Windows.Visibility.Visible
            Else
                IsUsingPicklist = True
                With Me.ValueDataPicklistComboBox
                    .Visibility = Windows.Visibility.Visible
                    .Items.Clear()
                    For Each plv In pl
                        .Items.Add(plv)
                    Next
                End With
            End If

            If thisData IsNot Nothing Then
                If IsUsingPicklist Then
                    With Me.ValueDataPicklistComboBox
                        ' Every entry was just added from the picklist as a PicklistValue, so the
                        ' cast succeeds. The match ignores case under the current culture; with no
                        ' match, the editable text takes thisData as it stands.
                        For i As Integer = 0 To .Items.Count - 1
                            Dim o As MachineEvent.PicklistValue = TryCast(.Items.Item(i), MachineEvent.PicklistValue)
                            If (o.Value.Equals(thisData.ToString, StringComparison.CurrentCultureIgnoreCase)) Then
                                .SelectedItem = o
                                Exit For
                            End If
                        Next
                        If (.SelectedItem Is Nothing) Then
                            .Text = thisData.ToString
                        End If
                    End With
                Else
                    Me.ValueDataTextBox.Text = thisData.ToString
                End If
            End If

        Else
            ' user cannot enter the value for an unknown data status
            '       actually value can be null from the SourceAndData Table, but
            '       user cannot enter anything.
        End If
    End Sub
#End Region
#Region "DataItem Content"
    ''' <summary>
    ''' Identifier choices are remembered per data item key, with a fallback per identifier type. A
    ''' data item never chosen before reads the last identifier chosen for any item of the same
    ''' type, because the missing key throws and the Catch reads the type slot. Storing Nothing
    ''' creates the key, so the fallback stops for that item from then on. Both get and set return
    ''' or ignore everything when the data item is Nothing or needs no identifier.
    ''' </summary>
    Private Property SelectedIdentifier(ByVal di As MachineEvent.DataItem) As Object
        Get
            ' do not return a non-nothing value unless we need the
            ' value based on the data item.
            If di Is Nothing Then
                Return Nothing
            End If
            If Not di.RequiresIdentifier Then
                Return Nothing
            End If

            ' get the last value selected for this MachineEvent dataItem.
            ' if the key does not exist, instead we'll trap the error and
            ' return the last selection for the identifier type.
            Dim o2 As Object = Nothing
            Try
                o2 = _selectedIdentifier.Item(di.Key)
            Catch ex As Exception
                o2 = Me.SelectedIdentifierByTypeId(di.IdentifierObjectTypeId)
            End Try
            Return o2
        End Get
        Set(ByVal value As Object)
            If di Is Nothing Then
                Return
            End If
            If Not di.RequiresIdentifier Then
                Return
            End If

            ' for those dataitems that don't look at the object, but look at the
            ' identifier handler, then we can retrieve the identifier handler
            ' results
            Me.SelectedIdentifierByTypeId(di.IdentifierObjectTypeId) = value
            ' The type slot is written as well, so the next unseen data item of this type starts
            ' from this value.
            _selectedIdentifier.Item(di.Key) = value
        End Set
    End Property
    ''' <summary>
    ''' Enum.IsDefined keeps undefined values from indexing the array: they read as Nothing, and
    ''' writes for them are dropped.
    ''' </summary>
    Private Property SelectedIdentifierByTypeId(ByVal typeId As MachineEvent.IdentifierObjectInterface.TypeIdEnum) As Object
        Get
            If [Enum].IsDefined(GetType(MachineEvent.IdentifierObjectInterface.TypeIdEnum), typeId) Then
                Return _selectedIdentifierByTypeId(typeId)
            End If
            Return Nothing
        End Get
        Set(ByVal value As Object)
            If [Enum].IsDefined(GetType(MachineEvent.IdentifierObjectInterface.TypeIdEnum), typeId) Then
                _selectedIdentifierByTypeId(typeId) = value
            End If
        End Set
    End Property
#End Region
#Region "SessionValue"
    ''' <summary>
    ''' The chosen value is saved to the profile when the tree loses focus.
    ''' </summary>
    Private Sub SessionValueTreeView_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles SessionValueTreeView.LostFocus
        EventData.SaveToProfile(EventData.SaveRuleEnum.Value)
    End Sub
    ''' <summary>
    ''' The order matters. UpdateDataEntryItemsValueData sets CurrentValue, UpdateWarningMessage
    ''' then reads it, and the Submit refresh comes last.
    ''' </summary>
    Private Sub SessionValueTreeView_SelectedItemChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of System.Object)) Handles SessionValueTreeView.SelectedItemChanged
        My.Application.DbRulesWrapper.LogMessage("SessionValueTreeView_SelectedItemChanged: begin", Sfm800DbRules.DbRulesWrapper.EMessageLevel.DEBUG)
        Try
            UpdateDataEntryItemsValueData(Me.SessionValueTreeView.SelectedItem)
            UpdateWarningMessage()
            UpdateSubmitButton()
        Catch ex As Exception
            My.Application.DbRulesWrapper.LogMessage(ex.ToString, Sfm800DbRules.DbRulesWrapper.EMessageLevel.ERROR)
        Finally
            My.Application.DbRulesWrapper.LogMessage("SessionValueTreeView_SelectedItemChanged: end")
        End Try
    End Sub
#End Region
#Region "StateValue"
    Private Sub StateValueTreeView_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles StateValueTreeView.LostFocus
        EventData.SaveToProfile(EventData.SaveRuleEnum.Value)
    End Sub
    ''' <summary>
    ''' As for sessions, CurrentValue is set before the warning reads it.
    ''' </summary>
    Private Sub StateValueTreeView_SelectedItemChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of System.Object)) Handles StateValueTreeView.SelectedItemChanged
        My.Application.DbRulesWrapper.LogMessage("StateValueTreeView_SelectedItemChanged: begin", Sfm800DbRules.DbRulesWrapper.EMessageLevel.DEBUG)
        Try
            UpdateDataEntryItemsValueData(Me.StateValueTreeView.SelectedItem)
            UpdateWarningMessage()
            UpdateSubmitButton()
        Catch ex As Exception
            My.Application.DbRulesWrapper.LogMessage(ex.ToString, Sfm800DbRules.DbRulesWrapper.EMessageLevel.ERROR)
        Finally
            My.Application.DbRulesWrapper.LogMessage("StateValueTreeView_SelectedItemChanged: end")
        End Try
    End Sub

#End Region
#Region "Value Data"
    ''' <summary>
    ''' Selecting a role group node sets CurrentValue to Nothing, because its header is the
    ''' RoleEnum, and leaves every value, job number and cycle time control hidden. A Nothing or
    ''' non-TreeViewItem argument returns before CurrentValue is touched. For a leaf, the value's
    ''' data is recovered from the profile into CurrentValueData and the value controls are rebuilt.
    ''' Job number or cycle time controls appear only for an Open value of a Session item.
    ''' </summary>
    Private Sub UpdateDataEntryItemsValueData(ByVal obj As Object)

        ValueDataLabel.Visibility = Windows.Visibility.Hidden

        ValueDataTextBox.Visibility = Windows.Visibility.Hidden

        ValueDataPicklistComboBox.Visibility = Windows.Visibility.Hidden

        JobNumberLabel.Visibility = Windows.Visibility.Hidden
        JobNumberTextBox.Visibility = Windows.Visibility.Hidden
        JobNumberPicklistComboBox.Visibility = Windows.Visibility.Hidden

        EditCycleTimeButton.Visibility = Windows.Visibility.Hidden
        CycleTimeValueTextBox.Visibility = Windows.Visibility.Hidden

        '
        ' the name suggests Treeview, so the header value
        ' for the obj should really be this object
        '
        If obj Is Nothing Then
            Return
        End If
        Dim tvi As TreeViewItem = TryCast(obj, TreeViewItem)
        If (tvi Is Nothing) Then
            ' we don't have a data item set up for the domain that
            ' we're expecting

            Return
        End If
        ' we expect a valueBase object as the header
        If tvi.HasHeader = False Then
            ' nothing further to do here; can't find the ValueBase object
            Return
        End If
        ' retrieve the ValueBase object if does exist and update the currently
        ' selected property so any following references know what is going on
        Me.CurrentValue = TryCast(tvi.Header, MachineEvent.ValueBase)
        Dim vb2 As MachineEvent.ValueBase = Me.CurrentValue

        If vb2 Is Nothing Then
            Return
        End If

        ' if there is data associated with this item, get that
        ' data and update the CurrentValueData property with it.
        ' that data is then taken as the most current value by 
        ' subsequent methods.
        If vb2.HasData Then
            ' Profile data replaces whatever was typed for this value before. A Nothing result
            ' from RecoverFromProfileValueData would throw on ToString here.
            Me.CurrentValueData = EventData.RecoverFromProfileValueData(vb2).ToString

            Me.UpdateDataEntryItemsValueData(CurrentValue, CurrentValueData)
        End If


        Dim di As MachineEvent.DataItem = EventData.DataItem
        If (di Is Nothing OrElse di.ValueTypeId <> MachineEvent.MdiValue.ValueTypeIdEnum.Session) Then
            Return
        End If
        Dim svCurrent As MachineEvent.SessionValue = TryCast(vb2, MachineEvent.SessionValue)
        If svCurrent Is Nothing Then
            Return
        Else
        End If

        ' for the remainder of this method, there's only data collection or a quality session to work with
        If (svCurrent.Role = MachineEvent.SessionValue.RoleEnum.Open) Then
            ' for a Session, open values should have a place that
            ' updates information that they need and that we would want
            ' in a MDI file, such as the jobnumber, cycle time, etc.
            Select Case di.UtilizationRoleId
                Case MachineEvent.DataItem.UtilizationRoleIdEnum.Production

                    ' we need to deal with the JobNumber issue
                    If di.RequiresJobNumber Then
                        InitializeJobNumber(di)
                        Me.JobNumberLabel.Visibility = Windows.Visibility.Visible
                        Dim pls As MachineEvent.PicklistSelection = di.PicklistSelectionJobNumber
                        If (pls Is Nothing) OrElse (pls.SelectedPicklist Is Nothing) Then
                            JobNumberTextBox.Visibility = Windows.Visibility.Visible
                        Else
                            JobNumberPicklistComboBox.Visibility = Windows.Visibility.Visible
                        End If
                    End If

                Case MachineEvent.DataItem.UtilizationRoleIdEnum.Gauge, _
                        MachineEvent.DataItem.UtilizationRoleIdEnum.InterruptProduction, _
                        MachineEvent.DataItem.UtilizationRoleIdEnum.PlannedDowntime, _
                        MachineEvent.DataItem.UtilizationRoleIdEnum.NotScheduledForWork
                    If di.RequiresCycleTime Then
                        InitializeCycleTime(di)
                        ' need to update cycle time textbox here
                        CycleTimeValueTextBox.Visibility = Windows.Visibility.Visible
                        EditCycleTimeButton.Visibility = Windows.Visibility.Visible

                    End If
            End Select
        End If
    End Sub

    Private Sub InitializeJobNumber(ByVal di As MachineEvent.DataItem)
    End Sub
    Private Sub InitializeCycleTime(ByVal di As MachineEvent.DataItem)

    End Sub
#End Region
#Region "Warning Message"
    ''' <summary>
    ''' This builds the warning above the entry area and decides whether Submit must ask first. With
    ''' no prior history on a non-Quality item, the first-event note is shown, with a prompt only
    ''' when the chosen session value is not an Open. With history on a Session item, another Close
    ''' or a Mark after a Close warns, and another Open after an Open or a Mark warns. Quality items
    ''' skip these checks.
    ''' </summary>
    Private Sub UpdateWarningMessage()
        If IsUpdatingWarningMessage Then
            Exit Sub
        Else
            IsUpdatingWarningMessage = True

            Try
                Dim vis As Windows.Visibility = Windows.Visibility.Hidden
                Dim msg As String = ""
                ' This is reset on each run, so only the rules below that match now can demand a
                ' confirmation.
                IsEnabledWarnOnSubmit = False

                Dim sv As MachineEvent.SessionValue = TryCast(Me.CurrentValue, MachineEvent.SessionValue)

                Dim di As MachineEvent.DataItem = EventData.DataItem
                Dim mt As MachineTool = EventData.MachineTool

                Dim hiLast As HistoryItem = GetLastHistoryItem(mt, di)

                If (di Is Nothing) OrElse (di.UtilizationRoleId <> MachineEvent.DataItem.UtilizationRoleIdEnum.Quality) Then
                    If (hiLast Is Nothing) Then
                        If (sv Is Nothing) Then
                            msg = "You are creating the first event since starting " & My.Application.Info.Title
                        ElseIf (sv.Role = MachineEvent.SessionValue.RoleEnum.Open) Then
                            msg = "You are creating the first event since starting " & My.Application.Info.Title
                        Else
                            msg = "You are creating the first event since starting " & My.Application.Info.Title & ". You may want to create an Open event before creating a " & sv.Role.ToString & " event."
                            IsEnabledWarnOnSubmit = True
                        End If
                        vis = Windows.Visibility.Visible
                    ElseIf (EventData.DataItem IsNot Nothing AndAlso EventData.DataItem.ValueTypeId = MachineEvent.MdiValue.ValueTypeIdEnum.Session) Then
                        If (sv IsNot Nothing) Then
                            Select Case hiLast.ValueRoleId
                                Case Sfm800ToolsCommon.MEvConstants.EMEvValueRoleId.ioCloseSession
                                    Select Case sv.Role
                                        Case MachineEvent.SessionValue.RoleEnum.Close, _
                                            MachineEvent.SessionValue.RoleEnum.Mark
                                            ' the last value was a close, so there is a problem
                                            ' if we're submitting a CLOSE or MARK session value.
                                            vis = Windows.Visibility.Visible
                                            msg = "You already Closed the previous session. Creating a " & sv.Role.ToString & " event will create an exception."
                                            IsEnabledWarnOnSubmit = True
                                    End Select
                                Case Sfm800ToolsCommon.MEvConstants.EMEvValueRoleId.ioOpenSession, _
                                        Sfm800ToolsCommon.MEvConstants.EMEvValueRoleId.MarkSession
                                    Select Case sv.Role
                                        Case MachineEvent.SessionValue.RoleEnum.Open
                                            ' last value was an OPEN or a MARK, so there is a problem
                                            ' if we're submitting another OPEN value.

                                            ' database is smart enough to deal with eliminating sequences
                                            ' when there is a CLOSE operation and thus this warning is 
                                            ' usually not necessary.
                                            vis = Windows.Visibility.Visible
                                            msg = "You have already Opened a session. Creating another Open event will create an exception."
                                            IsEnabledWarnOnSubmit = True
                                    End Select
                            End Select
                        End If
                    End If
                End If

                ' When mt.RRCMdiWarnsOnManualProductionEvent is set for a Production item, its
                ' text goes in front of any earlier text and always shows and prompts.
                If (di IsNot Nothing) AndAlso (di.UtilizationRoleId = MachineEvent.DataItem.UtilizationRoleIdEnum.Production) AndAlso (mt IsNot Nothing) AndAlso (mt.RRCMdiWarnsOnManualProductionEvent) Then
                    msg = MakeWarningForRRCMdiWarnsOnManualProductionEvent(msg)
                    IsEnabledWarnOnSubmit = True
                    vis = Windows.Visibility.Visible
                End If

                ' A conflict is put in front of the text but changes neither the visibility nor
                ' the submit prompt, so on its own it stays hidden.
                Dim hiPotentialConflict As HistoryItem = GetPotentialConflict(mt, di)
                If (hiPotentialConflict IsNot Nothing) Then
                    msg = MakeConflictWarning(hiPotentialConflict, msg)
                End If

                SessionValueWarningTextBlock.Text = msg
                SessionValueWarningTextBlock.Visibility = vis
            Catch ex As Exception
                Debug.Print(Sfm800DbStructure.Common.FormatMessage(ex))
            End Try
            IsUpdatingWarningMessage = False
        End If
    End Sub
    ''' <summary>
    ''' The result is "Usually this machine submits these events, and not X." followed, on a new
    ''' line, by any earlier warning.
    ''' </summary>
    Private Function MakeWarningForRRCMdiWarnsOnManualProductionEvent(ByVal baseWarning As String) As String
        Dim rStr As String = String.Format("Usually this machine submits these events, and not {0}.", My.Application.Info.ProductName)
        If (baseWarning.Trim.Length > 0) Then
            rStr &= vbNewLine & baseWarning
        End If
        Return rStr
    End Function
    Private Function MakeConflictWarning(ByVal hiConflict As HistoryItem, ByVal baseWarning As String) As String
        Dim rStr As String = String.Format("This machine has started a session that usually should end first: {0}", hiConflict.EventName)
        If (baseWarning.Trim.Length > 0) Then
            rStr &= vbNewLine & baseWarning
        End If
        Return rStr
    End Function
    ''' <summary>
    ''' The first item of the stored list for this pair is a candidate only when its view is
    ''' initialized. The last recorded item from GetLastRecordedHistoryItem is used when there is no
    ''' such candidate, and is otherwise compared with it; the choice between the two rests on
    ''' HistoryItem.IsLater. Either source may yield Nothing.
    ''' </summary>
    Private Function GetLastHistoryItem(ByVal mt As MachineTool, ByVal di As MachineEvent.DataItem) As HistoryItem

        ' see if there is an item in the machine event window
        Dim hi As HistoryItem = Nothing
        Dim hlvd As HistoryListViewData = GetSelectedHistoryListViewData(mt, di)
        If (hlvd IsNot Nothing) AndAlso (hlvd.IsViewInitialized) Then
            ' if so, then use the most recent one for the object to query
            hi = hlvd.Items.FirstOrDefault
        End If


        ' determine if there is an item in the file
        Dim hiFile As HistoryItem = GetLastRecordedHistoryItem(mt, di)

        ' determine which is the most recent
        If hi Is Nothing Then
            hi = hiFile
        Else
            If hi.IsLater(hiFile) Then
                hi = hiFile
            End If
        End If


        Return hi
    End Function
    ''' <summary>
    ''' get the last item added to the history queue, most recently added
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetMostRecentHistoryItem() As HistoryItem
        Dim rv As HistoryItem = Nothing

        Try
            rv = TryCast(HistoryListView.Items.GetItemAt(0), HistoryItem)
        Catch ex As Exception
            rv = Nothing
        End Try
        Return rv
    End Function
    ''' <summary>
    ''' This looks for an Open or Mark left standing on another data item of this machine. Roles are
    ''' walked in the order NotScheduledForWork, PlannedDowntime, InterruptProduction, Production,
    ''' stopping after the selected item's own role: a PlannedDowntime item checks two roles and a
    ''' Production item all four. Gauge and Quality never conflict, and a role outside this chain
    ''' also walks all four. Each candidate costs one GetLastHistoryItem call.
    ''' </summary>
    Private Function GetPotentialConflict(ByVal mt As MachineTool, ByVal diSelected As MachineEvent.DataItem) As HistoryItem
        If (mt Is Nothing) Or (diSelected Is Nothing) Then
            Return Nothing
        End If


        Select Case diSelected.UtilizationRoleId
            Case MachineEvent.DataItem.UtilizationRoleIdEnum.Gauge, _
                MachineEvent.DataItem.UtilizationRoleIdEnum.Quality
                Return Nothing
            Case Else
                ' we still may have a conflict
        End Select

        ' react based on the utilization type
        Dim hiPotentialConflict As HistoryItem = Nothing
        ' look for these items in sequence
        Dim roleToCheck As MachineEvent.DataItem.UtilizationRoleIdEnum = MachineEvent.DataItem.UtilizationRoleIdEnum.NotScheduledForWork

        Do While True

            ' get all of the dataitems in this class, user plan first
            Dim diCandidates As List(Of MachineEvent.DataItem) = GlobalData.MyData.DataItems.ItemListByUtilizationRole(roleToCheck)
            If diCandidates IsNot Nothing Then
                For Each diCandidate As MachineEvent.DataItem In diCandidates
                    ' looking for the same item, but if different
                    ' see if there a recent entry that is an OPEN.
                    If (diCandidate.DataItemNumber.Equals(diSelected.DataItemNumber) = False) Then
                        Dim hiTest As HistoryItem = GetLastHistoryItem(mt, diCandidate)
                        If (hiTest IsNot Nothing) Then
                            Select Case hiTest.ValueRoleId
                                Case Sfm800ToolsCommon.MEvConstants.EMEvValueRoleId.ioOpenSession, _
                                    Sfm800ToolsCommon.MEvConstants.EMEvValueRoleId.MarkSession
                                    hiPotentialConflict = hiTest
                                    Exit Do
                            End Select
                        End If
                    End If
                Next
            End If

            ' short circuiting our walk down the list based on the differences
            ' in the current values
            If (roleToCheck.Equals(diSelected.UtilizationRoleId)) Then
                ' we really do not need to search
                Return Nothing
            End If

            ' all of the items for the current step have been examined.
            Select Case roleToCheck
                Case MachineEvent.DataItem.UtilizationRoleIdEnum.NotScheduledForWork
                    roleToCheck = MachineEvent.DataItem.UtilizationRoleIdEnum.PlannedDowntime
                Case MachineEvent.DataItem.UtilizationRoleIdEnum.PlannedDowntime
                    roleToCheck = MachineEvent.DataItem.UtilizationRoleIdEnum.InterruptProduction
                Case MachineEvent.DataItem.UtilizationRoleIdEnum.InterruptProduction
                    roleToCheck = MachineEvent.DataItem.UtilizationRoleIdEnum.Production
                Case Else
                    Return Nothing
            End Select
        Loop

        Return hiPotentialConflict

    End Function
    ''' <summary>
    ''' Any failure, including a Nothing machine or data item, returns Nothing, and callers treat
    ''' that as no history. Item data and value data are taken only when their status is IsOK,
    ''' converted by their recorded type. The identifier is the object name for NcFile and User.
    ''' NcFile also gets a version, which reads 0 when it does not parse. Any other type uses the
    ''' raw identifier value.
    ''' </summary>
    Private Function GetLastRecordedHistoryItem(ByVal mt As MachineTool, ByVal di As MachineEvent.DataItem) As HistoryItem
        Dim hi As HistoryItem = Nothing

        Try
            ' get the most recent item recorded ... may or not actually
            ' match
            Dim mdr As Sfm800ToolsCommon.MEvDataRecord


            Dim sfd As New Sfm800ToolsCommon.SfData
            mdr = sfd.LastRecordedMEvDataRecord(GlobalData.MyRoot.Configuration.DbConfig.ConnectionString(Sfm800DbStructure.DbConfiguration.EDbType.DataCollection), _
                            GlobalData.MyRoot.Configuration.DbConfig.ConnectionString(Sfm800DbStructure.DbConfiguration.EDbType.SourceAndData), _
                            mt.Id, _
                            di.BaseRecordId)
            If mdr Is Nothing Then
                Return Nothing
            End If

            Dim eventName As String = mdr.Value.Description
            Dim eventTime As Date = mdr.DateTimeStamp

            Dim valueRoleId As Sfm800ToolsCommon.MEvConstants.EMEvValueRoleId = mdr.Value.RoleId
            Dim itemData As Object = Nothing
            If (mdr.ItemDataStatusId = Sfm800ToolsCommon.MEvConstants.EMEvDataStatusId.IsOK) Then
                Select Case mdr.ItemDataTypeId
                    Case Sfm800ToolsCommon.MEvConstants.EMEvItemDataTypeId.EnumSingle
                        itemData = mdr.ItemDataAsFloat
                    Case Sfm800ToolsCommon.MEvConstants.EMEvItemDataTypeId.EnumInteger
                        itemData = mdr.ItemDataAsInteger
                    Case Else
                        itemData = mdr.ItemDataAsText
                End Select
            End If


            Dim strIdentifierName As String = ""
            Dim lngIdentifierVersion As Long = 0
            Select Case mdr.IdentifierObjectTypeId
                Case Sfm800ToolsCommon.MEvConstants.EMEvIdentifierObjectTypeId.NCFileId
                    strIdentifierName = mdr.IdentifierObjectName
                    If Not Long.TryParse(mdr.IdentifierObjectVersion, lngIdentifierVersion) Then
                        lngIdentifierVersion = 0
                    End If
                Case Sfm800ToolsCommon.MEvConstants.EMEvIdentifierObjectTypeId.UserId
                    strIdentifierName = mdr.IdentifierObjectName
                Case Else
                    strIdentifierName = mdr.IdentifierValue
            End Select

            Dim valueDescription As String = ""
            Dim valueData As Object = Nothing
            If (mdr.Value.DataStatusId = Sfm800ToolsCommon.MEvConstants.EMEvDataStatusId.IsOK) Then
                Select Case mdr.Value.DataTypeId
                    Case Sfm800ToolsCommon.MEvConstants.EMEvValueDataTypeId.EnumSingle
                        valueData = mdr.Value.DataAsFloat
                    Case Sfm800ToolsCommon.MEvConstants.EMEvValueDataTypeId.EnumInteger
                        valueData = mdr.Value.DataAsInteger
                    Case Else
                        valueData = mdr.Value.DataAsText
                End Select
            End If
            hi = HistoryItem.Create(eventName, eventTime, valueRoleId, itemData, strIdentifierName, lngIdentifierVersion, valueDescription, valueData)
        Catch ex As Exception
            hi = Nothing
        End Try
        Return hi
    End Function
#End Region
    ''' <summary>
    ''' The text is recorded under the selected value's key before Submit is refreshed.
    ''' </summary>
    Private Sub ValueDataTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        My.Application.DbRulesWrapper.LogMessage("ValueDataTextBox_TextChanged: begin", Sfm800DbRules.DbRulesWrapper.EMessageLevel.DEBUG)
        Try
            ' are we updating the buttons as a result of code changes, or real changes by the user?
            If Not EventData.StripDelimiters(Me.ValueDataTextBox) Then
                CurrentValueData = Me.ValueDataTextBox.Text
                UpdateSubmitButton()
            End If
        Catch ex As Exception
            My.Application.DbRulesWrapper.LogMessage(ex.ToString, Sfm800DbRules.DbRulesWrapper.EMessageLevel.ERROR)
        Finally
            My.Application.DbRulesWrapper.LogMessage("ValueDataTextBox_TextChanged: end")
        End Try
    End Sub
    ''' <summary>
    ''' collect and save the most recently selected value being considered
    ''' by the user
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property CurrentValue() As MachineEvent.ValueBase
        Get
            Return _currentValue
        End Get
        Set(ByVal value As MachineEvent.ValueBase)
            _currentValue = value
        End Set
    End Property
    ''' <summary>
    ''' collect and save the most recently selected VALUE based on the 
    ''' most recently selected dataItem.
    ''' he has most recently selected for the given dataItem
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property CurrentValueData() As String
        Get
            ' This delegates to the keyed property for CurrentValue. With no current value, reads
            ' give "" and writes are dropped.
            Return CurrentValueData(CurrentValue)
        End Get
        Set(ByVal value As String)
            CurrentValueData(CurrentValue) = value
        End Set
    End Property
    ''' <summary>
    ''' manages the values for the most recent value associated with a particular
    ''' mdi value item
    ''' </summary>
    ''' <param name="v"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property CurrentValueData(ByVal v As MachineEvent.ValueBase) As String
        Get
            If v Is Nothing Then
                Return ""
            Else
            End If
            ' Retrieve the ValueBase data ... if does not exist yet, just
            ' return the nothing
            Dim strValueData As String = ""
            ' A value never written throws KeyNotFoundException here, and that reads as "".
            Try
                strValueData = _currentValueData.Item(v.Key)
            Catch ex As Exception
                strValueData = ""
            End Try

            Return strValueData
        End Get
        Set(ByVal value As String)
            If v IsNot Nothing Then
                _currentValueData.Item(v.Key) = value
            End If
        End Set
    End Property
#End Region
#Region "Properties"
    Private ReadOnly Property EventData() As MachineEvent.EventData
        Get
            Return _eventData
        End Get
    End Property
    Private Property ProblemDetails() As String
        Get
            Return _problemDetails
        End Get
        Set(ByVal value As String)
            _problemDetails = value
        End Set
    End Property
#End Region

#Region "Notification"
    ''' <summary>
    ''' This is public, so other parts of the program can report problems. Only the last
    ''' ProblemDetails text is kept for the Error Details button.
    ''' </summary>
    Public Sub NotifyConnectionFailure()
        ProblemDetails = "database connection failed"
        Me.cmdErrorDetails.Visibility = Windows.Visibility.Visible
    End Sub
    ''' <summary>
    ''' flag a notification to the maindisplay and also store
    ''' copy of the problem in the class for use on demand
    ''' </summary>
    ''' <param name="strMessage"></param>
    ''' <param name="strLogged"></param>
    ''' <remarks>save the message for later display</remarks>
    Public Sub NotifyError(ByVal strMessage As String, ByVal strLogged As String)
        ' This overwrites any earlier problem text.
        ProblemDetails = strMessage
        Debug.Print(strMessage)

        ' display notification
        Me.cmdErrorDetails.Visibility = Windows.Visibility.Visible
    End Sub
    ''' <summary>
    ''' display the ProblemDetails
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ErrorDetailsButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' The button is hidden after showing the text; ProblemDetails keeps it until the next
        ' notification.
        MsgBox(ProblemDetails)
        Me.cmdErrorDetails.Visibility = Windows.Visibility.Collapsed
    End Sub
#End Region
#Region "On change, Save and Restore State"
    ''' <summary>
    ''' Profile saves happen when the user leaves each field, not on every keystroke.
    ''' </summary>
    Private Sub ValueDataTextBox_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ValueDataTextBox.LostFocus
        EventData.SaveToProfile(EventData.SaveRuleEnum.ValueData)
    End Sub
#End Region
#Region "Non-TreeView List View, Sizing Issues"
    ''' <summary>
    ''' MinWidth ratchets up to the widest width seen, so the box never shrinks back: grown from 120
    ''' to 180, it keeps 180 even after shorter text. With the default infinite MaxWidth, the upper
    ''' check always passes.
    ''' </summary>
    Private Sub ValueDataTextBox_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles ValueDataTextBox.SizeChanged
        If ValueDataTextBox.MinWidth < ValueDataTextBox.ActualWidth And ValueDataTextBox.ActualWidth <= ValueDataTextBox.MaxWidth Then
            ValueDataTextBox.MinWidth = ValueDataTextBox.ActualWidth
        End If
    End Sub

    ''' <summary>
    ''' This is the same ratchet for the preview text.
    ''' </summary>
    Private Sub ResultText_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles ResultText.SizeChanged
        If ResultText.MinWidth < ResultText.ActualWidth And ResultText.ActualWidth <= ResultText.MaxWidth Then
            ResultText.MinWidth = ResultText.ActualWidth
        End If
    End Sub
#End Region
#Region "History List View"
    ''' <summary>
    ''' The list is cleared first, so a missing machine or data item leaves it empty. Without an
    ''' initialized stored view, a GridView is built from the data item: Event (Session or State
    ''' only), Time, the identifier name, Version (NcFile only), item data, and Value and Data when
    ''' any value HasData. A Session item with an NcFile identifier and data values gets six
    ''' columns, or seven with item data.
    ''' </summary>
    Private Sub SetupHistoryListView()
        IsSettingUpHistoryListView = True

        Try
            ' The view is dropped before Items.Clear. A failure here is reported, but setup
            ' continues.
            HistoryListView.View = Nothing
            HistoryListView.Items.Clear()
        Catch ex As Exception
            MessageBox.Show("Cannot clean up history list view")
        End Try

        If (EventData.MachineTool Is Nothing) Or (EventData.DataItem Is Nothing) Then
            Return
        End If


        Try
            ' retrieve GridView for this file, but set it up if it does not
            ' exist yet.
            Dim hlvd As HistoryListViewData = GetSelectedHistoryListViewData(EventData.MachineTool, EventData.DataItem)
            ' A pair never stored has no entry. The new view is shown empty, and the entry is
            ' created by StoreHistoryListView on the next switch or close.
            If (hlvd Is Nothing) OrElse (hlvd.IsViewInitialized = False) Then
                Dim IsDataNeeded As Boolean = False

                Dim gv As New GridView
                Dim gvc As GridViewColumn = Nothing
                gv.AllowsColumnReorder = False
                ' first column ... the name of the event
                ' second column ... the jobnumber
                ' fourth column ... the label associated with the value

                ' do we list an event such as CLOSE or OPEN (no VALUE)
                ' or a value, or a temperature or NONE
                Select Case EventData.DataItem.ValueTypeId
                    Case MachineEvent.MdiValue.ValueTypeIdEnum.Session, _
                        MachineEvent.MdiValue.ValueTypeIdEnum.State
                        IsDataNeeded = True
                End Select

                ' add the event column ... if we're displaying details
                If (IsDataNeeded) Then
                    gvc = New GridViewColumn
                    gvc.Header = "Event"
                    gvc.Width = Double.NaN
                    gvc.DisplayMemberBinding = New System.Windows.Data.Binding("EventName")
                    gv.Columns.Add(gvc)
                End If

                ' add the time column ... always
                gvc = New GridViewColumn
                gvc.Header = "Time"
                gvc.Width = Double.NaN
                gvc.DisplayMemberBinding = New System.Windows.Data.Binding("EventTime")
                gv.Columns.Add(gvc)

                ' add the omne and only identifer object column
                ' the time and date are represented by its own unique column.
                If EventData.DataItem.RequiresIdentifier Then
                    gvc = New GridViewColumn
                    gvc.Header = EventData.DataItem.IdentifierName
                    gvc.Width = Double.NaN
                    gvc.DisplayMemberBinding = New System.Windows.Data.Binding("IdentifierName")
                    gv.Columns.Add(gvc)

                    ' add a column only if we're looking at a file name, otherwise skip it
                    Select Case EventData.DataItem.IdentifierObjectTypeId
                        Case MachineEvent.IdentifierObjectInterface.TypeIdEnum.NcFile
                            gvc = New GridViewColumn
                            gvc.Header = "Version"
                            gvc.DisplayMemberBinding = New System.Windows.Data.Binding("IdentifierVersion")
                            gv.Columns.Add(gvc)
                    End Select
                End If

                ' add the item data column, if a state value like 
                ' a temperature or a speed or some otehr designed
                ' data
                If (EventData.DataItem.HasItemData) Then
                    gvc = New GridViewColumn
                    gvc.Header = EventData.DataItem.ItemDataDescription
                    gvc.Width = Double.NaN
                    gvc.DisplayMemberBinding = New System.Windows.Data.Binding("ItemData")
                    gv.Columns.Add(gvc)
                End If

                ' if we have value values in this data item,
                ' then add a column
                If (IsDataNeeded) Then
                    Dim blnAddColumn As Boolean = False
                    Select Case EventData.DataItem.ValueTypeId
                        Case MachineEvent.MdiValue.ValueTypeIdEnum.Session
                            For Each v As MachineEvent.SessionValue In EventData.DataItem.SessionList.Values
                                If v.HasData Then
                                    blnAddColumn = True
                                    Exit For
                                End If
                            Next
                        Case MachineEvent.MdiValue.ValueTypeIdEnum.State
                            For Each v As MachineEvent.StateValue In EventData.DataItem.StateList.Values
                                If v.HasData Then
                                    blnAddColumn = True
                                    Exit For
                                End If
                            Next
                    End Select
                    If (blnAddColumn) Then
                        gvc = New GridViewColumn
                        gvc.Header = "Value"
                        gvc.Width = Double.NaN
                        gvc.DisplayMemberBinding = New System.Windows.Data.Binding("ValueDescription")
                        gv.Columns.Add(gvc)

                        gvc = New GridViewColumn
                        gvc.Header = "Data"
                        gvc.Width = Double.NaN
                        gvc.DisplayMemberBinding = New System.Windows.Data.Binding("ValueData")
                        gv.Columns.Add(gvc)
                    End If
                End If

                ' apply the changes to the UI
                HistoryListView.View = gv

                If hlvd IsNot Nothing Then
                    hlvd.Recover(Me.HistoryListView, gv)
                End If
            Else
                hlvd.Recover(Me.HistoryListView)
            End If

        Catch ex As Exception
            MessageBox.Show("Cannot set up history list view")
        End Try
    End Sub
    ''' <summary>
    ''' This creates the entry for the current pair on the first store.
    ''' </summary>
    Private Sub StoreHistoryListView()
        If (EventData.MachineTool Is Nothing) Then
            Return
        End If
        If (EventData.DataItem Is Nothing) Then
            Return
        End If

        Dim hlvd As HistoryListViewData = GetSelectedHistoryListViewData(EventData.MachineTool, EventData.DataItem)
        If (hlvd Is Nothing) Then
            hlvd = HistoryListViewData.Create(EventData.MachineTool, EventData.DataItem)
            If (hlvd IsNot Nothing) Then
                ' Add throws on a duplicate key. It runs only after the lookup by
                ' HistoryListViewData.Key(mt, di) failed, so that key has to equal hlvd.Key.
                _HistoryListViewDataDictionary.Add(hlvd.Key, hlvd)
            End If
        End If

        If (hlvd IsNot Nothing) Then
            hlvd.Store(Me.HistoryListView)
        End If
    End Sub
    ''' <summary>
    ''' Any failure, such as a missing key or a dictionary not yet created before Loaded, reads as
    ''' Nothing.
    ''' </summary>
    Private Function GetSelectedHistoryListViewData(ByVal mt As MachineTool, ByVal di As MachineEvent.DataItem) As HistoryListViewData
        Try
            Return _HistoryListViewDataDictionary.Item(HistoryListViewData.Key(mt, di))
        Catch ex As Exception
            Debug.Print("Cannot find matching item")
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' The newest row goes to the top, and the list holds at most conHistorySize rows: at 10 rows
    ''' an insert makes 11, and RemoveAt(10) drops the bottom one. Nothing is added while no view is
    ''' set, that is, without both a machine and a data item.
    ''' </summary>
    Private Sub UpdateHistory(ByVal outputTime As DateTime)
        If HistoryListView.View IsNot Nothing Then
            ' if no grid is being displayed, then adding a row for a nonexistent grid is 
            ' superfluous
            Dim hi As HistoryItem = MakeHistoryItem(outputTime)
            If hi IsNot Nothing Then
                HistoryListView.Items.Insert(0, hi)

                If HistoryListView.Items.Count > conHistorySize Then
                    HistoryListView.Items.RemoveAt(conHistorySize)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Generic items need no follow-up after a submit.
    ''' </summary>
    Private Sub UpdateItemDataValueData()

        Select Case EventData.DataItem.ValueTypeId
            Case MachineEvent.MdiValue.ValueTypeIdEnum.State
                UpdateItemDataValueDataState()
            Case MachineEvent.MdiValue.ValueTypeIdEnum.Session
                UpdateItemDataValueDataSession()
        End Select
    End Sub
    ''' <summary>
    ''' After a submit, this preselects the session value that normally comes next. After a Close it
    ''' picks the default Open. After an Open it picks the Mark with the lowest SortPosition, else
    ''' the default Close. After a Mark it picks the next Mark with a higher SortPosition, else the
    ''' default Close. With Marks at 10, 20 and 30, submitting 20 selects 30, and submitting 30
    ''' selects the default Close. Nothing happens when the tree is hidden or no leaf is selected.
    ''' </summary>
    Private Sub UpdateItemDataValueDataSession()
        If SessionValueTreeView.IsVisible = False Then
            Return
        End If
        Dim tvi As TreeViewItem = TryCast(SessionValueTreeView.SelectedItem, TreeViewItem)
        If tvi Is Nothing Then
            Return
        End If
        Debug.Print(tvi.ToString)

        Dim sv As MachineEvent.SessionValue = TryCast(tvi.Header, MachineEvent.SessionValue)
        If sv Is Nothing Then
            Return
        End If
        ' check if this a marker ... we'll setup a variable to update this
        ' value as needed.
        Dim svMarker As MachineEvent.SessionValue = Nothing
        If sv.Role = MachineEvent.SessionValue.RoleEnum.Mark Then
            svMarker = sv
        End If

        Debug.Print(sv.ToString)
        Dim IsOpen As Boolean = False
        Dim IsClose As Boolean = False
        Dim IsMark As Boolean = False
        Select Case sv.Role
            Case MachineEvent.SessionValue.RoleEnum.Close
                IsClose = True
            Case MachineEvent.SessionValue.RoleEnum.Mark
                IsMark = True
            Case MachineEvent.SessionValue.RoleEnum.Open
                IsOpen = True
            Case Else

        End Select

        ' After a Close, the item data text is cleared in whichever of the two controls is
        ' showing.
        If IsClose Then
            With Me.ItemDataTextBox
                If .IsVisible And .Focusable Then
                    .Focus()
                    .Text = ""
                End If
            End With
            With Me.ItemDataPicklistComboBox
                If .IsVisible And .Focusable Then
                    .Focus()
                    .Text = ""
                End If
            End With
        End If

        Dim SessionSelectItem As TreeViewItem = Nothing
        Dim ComesAfterMarkSelectItem As TreeViewItem = Nothing
        Dim ComesBeforeMarkSelectItem As MachineEvent.SessionValue = Nothing
        Dim ComesBeforeMarkSelectItemTvi As TreeViewItem = Nothing
        With Me.SessionValueTreeView
            Dim stack As New Stack(Of Object)
            Dim d As Object

            ' push the top level elements in the treeview into
            ' a stack.
            For Each s As Object In .Items
                stack.Push(s)
            Next

            ' This is a depth-first walk over all nodes. Group nodes only push their children, and
            ' every leaf is examined.
            Do While stack.Count > 0
                ' pop things off the top of the stack until
                ' we find empty nodes ... FOR NOW, they have no
                ' children
                d = stack.Pop

                Dim tvi3 As TreeViewItem = TryCast(d, TreeViewItem)
                If tvi3 Is Nothing Then
                    ' skip items that are not of the type that we expect
                    Continue Do
                End If

                ' find items that have other items as children, mostly
                ' because they represent the group header, but not 
                ' items that are children of the group header.
                ' should be leaf nodes.
                If tvi3.Items.Count > 0 Then
                    For Each d3 As Object In tvi3.Items
                        stack.Push(d3)
                    Next
                Else
                    ' I thought this was a ValueBase, but apparently in this
                    ' case it is a Session Value
                    Dim s3 As MachineEvent.SessionValue = TryCast(tvi3.Header, MachineEvent.SessionValue)
                    If s3 IsNot Nothing Then
                        If IsClose Then
                            ' after a CLOSE, cat-ch the OPEN session value with the
                            ' DEFAULT flag turned on.
                            If (s3.Role = MachineEvent.SessionValue.RoleEnum.Open) And (s3.IsDefault = True) Then
                                SessionSelectItem = tvi3
                            End If
                        ElseIf IsOpen Then
                            ' after an OPEN, we want the first MARK, otherwise the
                            ' default CLOSE session value.
                            Select Case s3.Role
                                Case MachineEvent.SessionValue.RoleEnum.Mark
                                    If (ComesBeforeMarkSelectItem Is Nothing) Then
                                        ComesBeforeMarkSelectItem = s3
                                        ComesBeforeMarkSelectItemTvi = tvi3
                                    ElseIf s3.SortPosition < ComesBeforeMarkSelectItem.SortPosition Then
                                        ComesBeforeMarkSelectItem = s3
                                        ComesBeforeMarkSelectItemTvi = tvi3
                                    End If

                                Case MachineEvent.SessionValue.RoleEnum.Close
                                    If (s3.IsDefault) Then
                                        ComesAfterMarkSelectItem = tvi3
                                    End If
                            End Select
                        ElseIf IsMark Then
                            ' after a MARK, we want the next MARK that sorts after
                            ' the current one, otherwise the default CLOSE session value.
                            Select Case s3.Role
                                Case MachineEvent.SessionValue.RoleEnum.Mark
                                    If sv.SortPosition < s3.SortPosition Then
                                        If (ComesBeforeMarkSelectItem Is Nothing) Then
                                            ComesBeforeMarkSelectItem = s3
                                            ComesBeforeMarkSelectItemTvi = tvi3
                                        ElseIf s3.SortPosition < ComesBeforeMarkSelectItem.SortPosition Then
                                            ComesBeforeMarkSelectItem = s3
                                            ComesBeforeMarkSelectItemTvi = tvi3
                                        End If
                                    End If

                                Case MachineEvent.SessionValue.RoleEnum.Close
                                    If (s3.IsDefault) Then
                                        ComesAfterMarkSelectItem = tvi3
                                    End If
                            End Select
                        Else

                        End If
                    End If

                    ' This clearing runs once per leaf visited, moving focus into the value-data
                    ' control and back to that leaf each time.
                    With Me.ValueDataTextBox
                        If (.IsVisible) And (.Focusable) Then
                            .Focus()
                            .Text = ""
                            tvi3.Focus()
                        End If
                    End With
                    With Me.ValueDataPicklistComboBox
                        If (.IsVisible) And (.Focusable) Then
                            .Focus()
                            .Text = ""
                            tvi3.Focus()
                        End If
                    End With
                End If
            Loop
        End With

        ' select whatever item we ended up selecting for this
        ' session value.
        Dim tvi2 As TreeViewItem = Nothing
        ' Selecting the chosen node raises SessionValueTreeView_SelectedItemChanged, which
        ' rebuilds the value controls and refreshes the warning and Submit.
        If IsClose Then
            tvi2 = SessionSelectItem
        ElseIf IsOpen Or IsMark Then
            If (ComesBeforeMarkSelectItemTvi IsNot Nothing) Then
                tvi2 = ComesBeforeMarkSelectItemTvi
            Else
                tvi2 = ComesAfterMarkSelectItem
            End If
        End If

        ' select whatever element we've determined should be selected
        If tvi2 IsNot Nothing Then
            ' set the value within treeview
            tvi2.IsSelected = True
            ' put the focus back to this element to satisfy
            ' further use
            tvi2.Focus()
        End If
    End Sub
    ''' <summary>
    ''' This clears the state value data, then moves focus through the text box to Submit. When the
    ''' box takes focus, leaving it runs ValueDataTextBox_LostFocus and its profile save.
    ''' </summary>
    Private Sub UpdateItemDataValueDataState()
        ' set the value within treeview
        If ValueDataTextBox.Visibility = Windows.Visibility.Visible Then
            ValueDataTextBox.Text = ""
            ValueDataTextBox.Focus()
            SubmitButton.Focus()
        End If
    End Sub
    ''' <summary>
    ''' The history row is built from EventData as last filled by UpdateSubmitButton. ValueRoleId
    ''' starts at -1 and stays there only for a session value whose role is none of Close, Mark or
    ''' Open. NcFile and User identifiers fall back to IdentifierText when no object is held.
    ''' </summary>
    Private Function MakeHistoryItem(ByVal outputTime As DateTime) As HistoryItem

        ' initialize for now and assign as properties come
        ' available or not
        Dim ValueDescription As String = ""
        Dim ValueDataDescription As String = ""
        Dim ValueData As Object = Nothing
        Dim ItemData As Object = Nothing
        Dim IdentifierText As String = ""
        Dim IdentifierVersion As Long = 0
        Dim ValueRoleId As Sfm800ToolsCommon.MEvConstants.EMEvValueRoleId = -1

        With EventData
            Select Case .DataItem.ValueTypeId
                Case MachineEvent.MdiValue.ValueTypeIdEnum.Session
                    ValueDescription = .SessionValue.Description
                    Select Case .SessionValue.Role
                        Case MachineEvent.SessionValue.RoleEnum.Close
                            ValueRoleId = Sfm800ToolsCommon.MEvConstants.EMEvValueRoleId.ioCloseSession
                        Case MachineEvent.SessionValue.RoleEnum.Mark
                            ValueRoleId = Sfm800ToolsCommon.MEvConstants.EMEvValueRoleId.MarkSession
                        Case MachineEvent.SessionValue.RoleEnum.Open
                            ValueRoleId = Sfm800ToolsCommon.MEvConstants.EMEvValueRoleId.ioOpenSession
                    End Select

                    If .SessionValue.HasData Then
                        ValueDataDescription = .SessionValue.DataDescription
                        ValueData = .ValueData
                    End If
                Case MachineEvent.MdiValue.ValueTypeIdEnum.State
                    ValueDescription = .StateValue.Description
                    ValueRoleId = Sfm800ToolsCommon.MEvConstants.EMEvValueRoleId.ValueEntry

                    If .StateValue.HasData Then
                        ValueDataDescription = .StateValue.DataDescription
                        ValueData = .ValueData
                    End If
                Case Else
                    ValueDescription = "(Generic)"
                    ValueRoleId = Sfm800ToolsCommon.MEvConstants.EMEvValueRoleId.GenericEntry
            End Select

            If .DataItem.HasItemData Then
                ItemData = .ItemData
            End If

            If .DataItem.RequiresIdentifier Then
                Select Case .DataItem.IdentifierObjectTypeId
                    Case MachineEvent.IdentifierObjectInterface.TypeIdEnum.NcFile
                        Dim nc As NcFile = TryCast(.IdentifierObject, NcFile)
                        If nc Is Nothing Then
                            IdentifierText = .IdentifierText
                        Else
                            IdentifierText = nc.Name
                            IdentifierVersion = nc.Version
                        End If
                    Case MachineEvent.IdentifierObjectInterface.TypeIdEnum.User
                        Dim usr As User = TryCast(.IdentifierObject, User)
                        If usr Is Nothing Then
                            IdentifierText = .IdentifierText
                        Else
                            IdentifierText = usr.UserName
                        End If
                    Case Else
                        IdentifierText = .IdentifierText
                End Select
            End If


        End With
        MakeHistoryItem = HistoryItem.Create(ValueDescription, _
                                            outputTime, ValueRoleId, ItemData, _
                                            IdentifierText, IdentifierVersion, _
                                            ValueDataDescription, ValueData)
    End Function
#End Region
#Region "modify identifer object"
    Private Sub MainWindow_Unloaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Unloaded
        My.Application.DbRulesWrapper.LogMessage("MainWindow_Unloaded: start", Sfm800DbRules.DbRulesWrapper.EMessageLevel.DEBUG)

        If EventData.MachineTool Is Nothing Then
            Debug.Print("Machine tool: nothing")
        Else
            Debug.Print("Machine tool: " & EventData.MachineTool.Name)
        End If

        If EventData.DataItem Is Nothing Then
            Debug.Print("Data item: nothing")
        Else
            Debug.Print("Data item: " & EventData.DataItem.DataItemName)
        End If

        My.Application.DbRulesWrapper.LogMessage("MainWindow_Unloaded: end")
    End Sub
    Private Sub IdentifierValueText_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles IdentifierValueText.LostFocus
        EventData.SaveToProfile(EventData.SaveRuleEnum.Identifier)
    End Sub
    Private Sub ItemDataTextBox_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ItemDataTextBox.LostFocus
        EventData.SaveToProfile(EventData.SaveRuleEnum.ItemData)
    End Sub
#End Region
#Region "Date Time"
    ''' <summary>
    ''' The list is built on first access from every RuleId and is shared by all windows; the
    ''' private constructor keeps Items as the only source.
    ''' </summary>
    Private Class DateTimeRules
        Inherits List(Of DateTimeRule)
        Private Shared _items As DateTimeRules = Nothing
        Private Sub New()
        End Sub
        Public Shared ReadOnly Property Items() As DateTimeRules
            Get
                If (_items Is Nothing) Then
                    Setup()
                End If
                Return _items
            End Get
        End Property
        Private Shared Sub Setup()
            _items = New DateTimeRules
            For Each o As DateTimeRule.RuleId In [Enum].GetValues(GetType(DateTimeRule.RuleId))
                _items.Add(DateTimeRule.Create(o))
            Next
        End Sub
    End Class
    ''' <summary>
    ''' ToString supplies the text shown in DateTimeRuleComboBox.
    ''' </summary>
    Private Class DateTimeRule
        Public Enum RuleId
            [Current]
            [Specified]
        End Enum
        Private _ruleId As RuleId
        Private Sub New()
        End Sub

        Private Sub New(ByVal enmId As RuleId)
            Me.Id = enmId
        End Sub
        Public Shared Function Create(ByVal ruleId As RuleId) As DateTimeRule
            Return New DateTimeRule(ruleId)
        End Function
        Public Property Id() As RuleId
            Get
                Return _ruleId
            End Get
            Private Set(ByVal value As RuleId)
                _ruleId = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            Select Case Id
                Case RuleId.Current
                    Return "Current Time"
                Case RuleId.Specified
                    Return "Specified Time"
                Case Else
                    Return String.Format("Unspecfied Rule {0}", Id)
            End Select
        End Function
    End Class
#End Region
    ''' <summary>
    ''' The time entry, picker button and echo labels appear only for Specified, and Hidden keeps
    ''' their space reserved.
    ''' </summary>
    Private Sub DateTimeRuleComboBox_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles DateTimeRuleComboBox.SelectionChanged
        Dim visDta As Windows.Visibility = Windows.Visibility.Hidden
        Select Case SelectedDateTimeRuleId
            Case DateTimeRule.RuleId.Specified
                visDta = Windows.Visibility.Visible
        End Select
        DateTimeTextBox.Visibility = visDta
        EditEventDateTimeButton.Visibility = visDta
        EchoDateAndTimeLabelLabel.Visibility = visDta
        EchoDateAndTimeValueLabel.Visibility = visDta

        Me.UpdateSubmitButton()
    End Sub
    ''' <summary>
    ''' This also writes the echo label: empty for Current; for Specified, the parsed time in the
    ''' culture's full pattern ("F"), or "?" when the text does not parse, which disables Submit.
    ''' </summary>
    Private ReadOnly Property IsValidDateTime() As Boolean
        Get
            Dim dtDummy As DateTime
            Select Case SelectedDateTimeRuleId
                Case DateTimeRule.RuleId.Current
                    EchoDateAndTimeValueLabel.Content = ""
                    Return True
                Case DateTimeRule.RuleId.Specified
                    dtDummy = DateTime.Now
                    If (DateTime.TryParse(DateTimeTextBox.Text, dtDummy)) Then
                        EchoDateAndTimeValueLabel.Content = dtDummy.ToString("F")
                        Return True
                    Else
                        EchoDateAndTimeValueLabel.Content = "?"
                    End If
                Case Else
                    EchoDateAndTimeValueLabel.Content = ""
            End Select
            Return False
        End Get
    End Property
    Private Sub DateTimeTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles DateTimeTextBox.TextChanged
        UpdateSubmitButton()
    End Sub
    ''' <summary>
    ''' Get returns the trimmed text box when no picklist is selected, otherwise the selected item's
    ''' Value or the untrimmed combo text. Set assumes EventData.DataItem is not Nothing, and
    ''' matches picklist entries ignoring case under the invariant culture.
    ''' </summary>
    Private Property SelectedItemData() As String
        Get
            Dim di As MachineEvent.DataItem = EventData.DataItem
            If (di Is Nothing) Then
                Return ItemDataTextBox.Text.Trim
            Else
                Dim pls As MachineEvent.PicklistSelection = di.PicklistSelectionItemData
                If (pls Is Nothing) OrElse (pls.SelectedPicklist Is Nothing) Then
                    Return ItemDataTextBox.Text.Trim
                Else
                    If (ItemDataPicklistComboBox.SelectedItem Is Nothing) Then
                        Return ItemDataPicklistComboBox.Text
                    Else
                        Dim pv As MachineEvent.PicklistValue = TryCast(ItemDataPicklistComboBox.SelectedItem, MachineEvent.PicklistValue)
                        If (pv Is Nothing) Then
                            Return ItemDataPicklistComboBox.Text
                        Else
                            Return pv.Value
                        End If
                    End If
                End If
            End If
        End Get
        Set(ByVal value As String)
            Dim pls As MachineEvent.PicklistSelection = EventData.DataItem.PicklistSelectionItemData
            If (pls Is Nothing) OrElse (pls.SelectedPicklist Is Nothing) Then
                ItemDataTextBox.Text = value
            Else
                Dim IsSelectedCaptured As Boolean = False
                For Each o As Object In ItemDataPicklistComboBox.Items
                    Dim pv As MachineEvent.PicklistValue = TryCast(o, MachineEvent.PicklistValue)
                    If (pv IsNot Nothing) Then
                        If (pv.Value.Equals(value, StringComparison.InvariantCultureIgnoreCase)) Then
                            ItemDataPicklistComboBox.SelectedItem = o
                            IsSelectedCaptured = True
                            Exit For
                        End If
                    End If
                Next

                ' Text is written only when nothing is selected; if an entry was selected before
                ' and nothing matches, that entry stays.
                If (ItemDataPicklistComboBox.SelectedItem Is Nothing) Then
                    ItemDataPicklistComboBox.Text = value
                End If
            End If
        End Set
    End Property
    Private Sub IdentifierPicklistComboBox_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles IdentifierPicklistComboBox.LostFocus
        EventData.SaveToProfile(EventData.SaveRuleEnum.Identifier)
    End Sub

    ''' <summary>
    ''' This stores the selected PicklistValue object itself. IsValidIdentifier reads the combo box
    ''' directly, so the stored object only feeds the per-type fallback and later reads of
    ''' SelectedIdentifier.
    ''' </summary>
    Private Sub IdentifierPicklistComboBox_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles IdentifierPicklistComboBox.SelectionChanged
        ' user selects the DataItem automatically generates the identifer
        ' handler by virtue of the type identifer and is available by
        ' 
        ' store the selection
        Me.SelectedIdentifier(EventData.DataItem) = IdentifierPicklistComboBox.SelectedItem
        ' update the submit button logic
        UpdateSubmitButton()
    End Sub

    Private Sub IdentifierPicklistComboBox_TextInput(ByVal sender As System.Object, ByVal e As System.Windows.Input.TextCompositionEventArgs) Handles IdentifierPicklistComboBox.TextInput
        ' user selects the DataItem automatically generates the identifer
        ' handler by virtue of the type identifer and is available by
        ' 
        ' store the selection
        Me.SelectedIdentifier(EventData.DataItem) = IdentifierPicklistComboBox.Text
        ' update the submit button logic
        UpdateSubmitButton()
    End Sub

    Private Sub ItemDataPicklistComboBox_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ItemDataPicklistComboBox.LostFocus
        EventData.SaveToProfile(EventData.SaveRuleEnum.ItemData)
    End Sub

    Private Sub ItemDataPicklistComboBox_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ItemDataPicklistComboBox.SelectionChanged
        Dim pv As MachineEvent.PicklistValue = TryCast(ItemDataPicklistComboBox.SelectedItem, MachineEvent.PicklistValue)
        If (pv Is Nothing) Then
            SelectedItemData = ItemDataPicklistComboBox.Text
        Else
            SelectedItemData = pv.Value
        End If
        UpdateSubmitButton()
    End Sub

    Private Sub ItemDataPicklistComboBox_TextInput(ByVal sender As System.Object, ByVal e As System.Windows.Input.TextCompositionEventArgs) Handles ItemDataPicklistComboBox.TextInput
        SelectedItemData = ItemDataPicklistComboBox.Text
        UpdateSubmitButton()
    End Sub

    Private Sub ValueDataPicklistComboBox_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ValueDataPicklistComboBox.LostFocus
        EventData.SaveToProfile(EventData.SaveRuleEnum.ValueData)
    End Sub
    Private Sub ValueDataPicklistComboBox_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ValueDataPicklistComboBox.SelectionChanged
        My.Application.DbRulesWrapper.LogMessage("ValueDataPicklistComboBox_LostFocus: begin", Sfm800DbRules.DbRulesWrapper.EMessageLevel.DEBUG)
        Try
            Dim pv As MachineEvent.PicklistValue = TryCast(ValueDataPicklistComboBox.SelectedItem, MachineEvent.PicklistValue)
            If (pv Is Nothing) Then
                CurrentValueData = ValueDataPicklistComboBox.Text
            Else
                CurrentValueData = pv.Value
            End If
            UpdateSubmitButton()
        Catch ex As Exception
            My.Application.DbRulesWrapper.LogMessage(ex.ToString, Sfm800DbRules.DbRulesWrapper.EMessageLevel.ERROR)
        Finally
            My.Application.DbRulesWrapper.LogMessage("ValueDataPicklistComboBox_LostFocus: end")
        End Try
    End Sub
    Private Sub ValueDataPicklistComboBox_TextInput(ByVal sender As System.Object, ByVal e As System.Windows.Input.TextCompositionEventArgs) Handles ValueDataPicklistComboBox.TextInput
        CurrentValueData = ValueDataPicklistComboBox.Text
        UpdateSubmitButton()
    End Sub

    ''' <summary>
    ''' Every text change replaces the stored identifier with the typed text.
    ''' </summary>
    Private Sub IdentifierPicklistComboBox_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        Me.SelectedIdentifier(EventData.DataItem) = IdentifierPicklistComboBox.Text
        ' update the submit button logic
        UpdateSubmitButton()
    End Sub

    Private Sub ItemDataPicklistComboBox_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        SelectedItemData = ItemDataPicklistComboBox.Text
        UpdateSubmitButton()
    End Sub


    Private Sub ValueDataPicklistComboBox_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs)
        CurrentValueData = ValueDataPicklistComboBox.Text
        UpdateSubmitButton()
    End Sub
#Region "Date Time"

    ''' <summary>
    ''' The picker is bounded from GetEarliestEventTime to now, and starts at the parsed text or at
    ''' now. Any result other than a new value writes the initial value back, so the text is
    ''' normalized; no result leaves the text as it was.
    ''' </summary>
    Private Sub EditEventDateTimeButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim MinimumAllowedValue As DateTime = GetEarliestEventTime()
        Dim MaximumAllowedValue As DateTime = Now
        Dim SpecifiedValue As DateTime = Nothing
        If Not DateTime.TryParse(Me.DateTimeTextBox.Text, SpecifiedValue) Then
            SpecifiedValue = MaximumAllowedValue
        End If
        Dim rules As Sfm800DbRules.DateTimePickerForm.PickerRules = PickDateTimeHandler.MakeRules(sender, MinimumAllowedValue, MaximumAllowedValue, SpecifiedValue)
        Dim result2 As Sfm800DbRules.PickDateTimeResult = PickDateTimeHandler.HandleEditDateTimeClick(rules)

        If Not result2 Is Nothing Then
            If (result2.Status = Sfm800DbRules.SpecifyValueResult.StatusCode.NewValue) Then
                DateTimeTextBox.Text = result2.Value.ToString
            Else
                DateTimeTextBox.Text = rules.InitialValue.ToString
            End If
        End If
    End Sub
    ''' <summary>
    ''' find the most recent time used by this datetime
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetEarliestEventTime() As DateTime
        ' This returns the later of the most recent recorded event time and the newest item in the
        ' stored history list; it serves as the earliest time an event may be backdated to.
        Dim di As MachineEvent.DataItem = EventData.DataItem
        Dim mt As MachineTool = EventData.MachineTool

        ' determine the most recent time used by a dataItem
        ' in feeding to the .sdf file
        Dim dt2 As DateTime = Sfm800ToolsCommon.Utility.MyData.MachineEventHandler.DataRecords.GetMostRecentEventTime(MyUserFeedback, di, mt)

        ' determine if the most recent item entered is
        ' later in the list view
        Dim hlvd As HistoryListViewData = GetSelectedHistoryListViewData(mt, di)
        If (hlvd IsNot Nothing) Then
            Dim hi As HistoryItem = hlvd.GetMostRecentItem
            If (hi IsNot Nothing) Then
                If (DateTime.Compare(dt2, hi.EventTime) < 0) Then
                    dt2 = hi.EventTime
                End If
            End If
        End If
        Return dt2
    End Function
#End Region
    Private ReadOnly Property MyUserFeedback() As UserFeedbackMDI
        Get
            If (_MyUserFeedback Is Nothing) Then
                _MyUserFeedback = UserFeedbackMDI.Create
            End If
            Return _MyUserFeedback
        End Get
    End Property
#Region "Timer"
    ''' <summary>
    ''' The interval is one second. A DispatcherTimer ticks on the UI thread, so the Tick handler
    ''' may touch controls directly.
    ''' </summary>
    Private Sub SetupTimer()
        _dispatcherTimer = New System.Windows.Threading.DispatcherTimer()
        _dispatcherTimer.Interval = New TimeSpan(0, 0, 1)
        _dispatcherTimer.Start()
    End Sub
    ''' <summary>
    ''' Assigning Nothing to the WithEvents field also removes the Tick handler.
    ''' </summary>
    Private Sub CleanupTimer()
        If (_dispatcherTimer IsNot Nothing) Then
            _dispatcherTimer.Stop()
        End If
        _dispatcherTimer = Nothing
    End Sub

    ''' <summary>
    ''' The machine list is refreshed every second. Only the Select button and the machine label
    ''' follow the list; EventData is not touched.
    ''' </summary>
    Private Sub _dispatcherTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _dispatcherTimer.Tick
        GlobalData.MyData.MachineTools.Refresh()

        If (GlobalData.MyData.MachineTools.Count > 0) Then
            SelectMachineButton.IsEnabled = True

            If (EventData.MachineTool Is Nothing) Then
                lblMachine.Content = My.Resources.SelectAMachine
            Else
                ' Content is cleared before the same MachineTool is assigned again, because
                ' assigning an unchanged reference would not redraw the label with any new text.
                lblMachine.Content = Nothing
                lblMachine.Content = EventData.MachineTool
            End If
        Else
            SelectMachineButton.IsEnabled = False
            lblMachine.Content = My.Resources.NoDefinedMachines
        End If
    End Sub
#End Region

    ''' <summary>
    ''' This text box only triggers a Submit refresh; EventData.CycleTime changes only through the
    ''' cycle time picker.
    ''' </summary>
    Private Sub CycleTimeValueTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles CycleTimeValueTextBox.TextChanged
        UpdateSubmitButton()
    End Sub

    ''' <summary>
    ''' JobNumber follows every edit of the text box. For the picklist box, only selection changes
    ''' update it, using the selected item's text.
    ''' </summary>
    Private Sub JobNumberTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles JobNumberTextBox.TextChanged
        EventData.JobNumber = JobNumberTextBox.Text
        UpdateSubmitButton()
    End Sub

    Private Sub JobNumberPicklistComboBox_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles JobNumberPicklistComboBox.SelectionChanged
        If (JobNumberPicklistComboBox.SelectedItem Is Nothing) Then
            EventData.JobNumber = ""
        Else
            EventData.JobNumber = JobNumberPicklistComboBox.SelectedItem.ToString
        End If

        UpdateSubmitButton()
    End Sub

    ''' <summary>
    ''' The limits come from the data item: a precision unit, a minimum that depends on that unit,
    ''' and a maximum. EventData and the text box change only on a new value.
    ''' </summary>
    Private Sub EditCycleTimeButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles EditCycleTimeButton.Click
        Dim InitialValue As TimeSpan = EventData.CycleTime
        Dim pu As Sfm800DbRules.PickTimeSpanForm.PickerRules.ETimeUnits = EventData.DataItem.CycleTimePrecision
        Dim MinimumAllowedValue As TimeSpan = EventData.DataItem.CycleTimeMin(pu)
        Dim MaximumAllowedValue As TimeSpan = EventData.DataItem.CycleTimeMax

        Dim rules As Sfm800DbRules.PickTimeSpanForm.PickerRules = PickTimeSpanHandler.MakeRules(sender, pu, InitialValue, MinimumAllowedValue, MaximumAllowedValue)
        Dim Result As Sfm800DbRules.PickTimeSpanResult = PickTimeSpanHandler.HandlePickTimeSpanClick(rules)

        If (Result.Status = Sfm800DbRules.SpecifyValueResult.StatusCode.NewValue) Then
            EventData.CycleTime = Result.Value
            CycleTimeValueTextBox.Text = Result.Value.ToString
        End If
    End Sub
End Class
