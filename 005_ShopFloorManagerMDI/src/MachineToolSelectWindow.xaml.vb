' Shows a modal picker that lists machine tools and reports which one the user chose. The owner
' passes in the current choice and the machine collection. On Loaded, the list view gets two
' columns and is filled with the remote-command-enabled machine tools, with the current one
' preselected. OK or Cancel sets the accepted flag and hides the window. SelectedMachineTool then
' falls back to the passed-in default unless OK was pressed with a row selected.
Imports System.Windows
Imports System.Windows.Controls
Imports Sfm800ToolsCommon

Partial Public Class MachineToolSelectWindow
    Private Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal mw As MainWindow, ByVal defaultSelection As MachineTool, ByVal machines As MachineTools)

        Me.InitializeComponent()

        ' Places the window 25 units right of and below the main window's top-left corner, so mw
        ' must not be Nothing.
        Me.Left = mw.Left + 25
        Me.Top = mw.Top + 25

        Me.DefaultSelection = defaultSelection
        Me.Machines = machines
    End Sub

    Private _isAccepted As Boolean = False

    ''' <summary>
    ''' Yields the passed-in default when the dialog was cancelled, when it was dismissed without
    ''' OK, or when OK was pressed with no row selected; only OK together with a selected
    ''' MachineTool returns anything else.
    ''' </summary>
    Public ReadOnly Property SelectedMachineTool() As MachineTool
        Get

            If Not Me.IsAccepted Then
                Return Me.DefaultSelection
            End If

            Dim result As MachineTool = TryCast(MachineToolListView.SelectedItem, MachineTool)
            If result Is Nothing Then
                Return Me.DefaultSelection
            End If
            Return result
        End Get
    End Property

    Private Property IsAccepted() As Boolean
        Get
            Return _isAccepted
        End Get
        Set(ByVal value As Boolean)
            _isAccepted = value
        End Set
    End Property

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.IsAccepted = True
        ' Hiding instead of closing keeps the window and its list selection readable, so the
        ' caller can read SelectedMachineTool before closing it.
        Me.Hide()
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.IsAccepted = False
        Me.Hide()
    End Sub

    Private _defaultSelection As MachineTool = Nothing
    Private Property DefaultSelection() As MachineTool
        Get
            Return _defaultSelection
        End Get
        Set(ByVal value As MachineTool)
            _defaultSelection = value
        End Set
    End Property

    Private IsSettingUpMachineToolListView As Boolean = False
    Private Sub SetupMachineToolListView()
        IsSettingUpMachineToolListView = True

        Try
            MachineToolListView.View = Nothing
            MachineToolListView.Items.Clear()
        Catch ex As Exception
            MessageBox.Show("Cannot clean up history list view")
        End Try

        Try
            Dim gv As New GridView()
            gv.AllowsColumnReorder = False

            Dim gvc As GridViewColumn = Nothing

            gvc = New GridViewColumn()
            gvc.Header = "Machine"
            ' NaN makes the column size itself to its content.
            gvc.Width = Double.NaN
            ' Cell text comes from the Name property of each MachineTool added in the Loaded
            ' handler.
            gvc.DisplayMemberBinding = New System.Windows.Data.Binding("Name")
            gv.Columns.Add(gvc)

            gvc = New GridViewColumn()
            gvc.Header = "Logged-In User"
            gvc.Width = Double.NaN
            gvc.DisplayMemberBinding = New System.Windows.Data.Binding("LoggedInUserName")
            gv.Columns.Add(gvc)

            MachineToolListView.View = gv
        Catch ex As Exception
            MessageBox.Show("Cannot set up machine tool list view")
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the columns, then lists, in collection order, only the items that are MachineTool
    ''' instances with remote request commands enabled; a default that is filtered out or absent
    ''' leaves nothing selected.
    ''' </summary>
    Private Sub MachineToolSelectWindow_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Me.SetupMachineToolListView()

        With MachineToolListView
            .Items.Clear()

            If Not Me.Machines Is Nothing Then

                ' Refresh is throttled, so right after Choose has loaded the collection this call
                ' returns without querying the database again.
                Me.Machines.Refresh()

                Dim t As MachineTool = Nothing
                For Each mtb As MachineToolBase In Me.Machines
                    t = TryCast(mtb, MachineTool)
                    If t IsNot Nothing Then
                        If t.IsRemoteRequestCommandEnabled Then
                            .Items.Add(t)
                            If t.Equals(Me.DefaultSelection) Then
                                .SelectedItem = t
                            End If
                        End If
                    End If
                Next

            End If

        End With


    End Sub

    Private _machines As MachineTools = Nothing
    Private Property Machines() As MachineTools
        Get
            Return _machines
        End Get
        Set(ByVal value As MachineTools)
            _machines = value
        End Set
    End Property

End Class
