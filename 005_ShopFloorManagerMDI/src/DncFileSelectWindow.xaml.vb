' Lets the user pick one NC file record from a list loaded from the database and reports the
' choice back to the caller. Construction positions and sizes the window; on load, the query
' supplied by the NcFiles handler fills a DataSet that is bound to the list view. The OK and
' Cancel buttons record IsAccepted and hide the window, so the caller can still read IsAccepted
' and SelectedDncFile afterwards. SelectedDncFile depends on the Columns captured during loading.
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Controls
Imports System.Drawing

Public Partial Class DncFileSelectWindow
    Inherits System.Windows.Window
#Region "Construction"
    Private Sub New()
        InitializeComponent()
    End Sub
    Public Sub New(ByVal owner As Window, ByVal defaultSelection As NcFile, _
                   ByVal handler As NcFiles)
        InitializeComponent()
        ' The window is cascaded 25 units right of and below the owner, then sized to 80% of the
        ' screen working area.
        Left = owner.Left + 25
        Top = owner.Top + 25
        Dim wa As Rectangle = My.Computer.Screen.WorkingArea
        Dim screenWidth As Integer = wa.Width
        Dim screenHeight As Integer = wa.Height
        Dim screenRight As Integer = wa.Left + wa.Width
        Dim screenBottom As Integer = wa.Top + wa.Height
        Me.Width = screenWidth * 0.8
        Me.Height = screenHeight * 0.8
        ' The window is pushed back so its right and bottom edges stay inside the working area.
        ' For example, with a 1920-wide area the width is 1536; an owner at Left 500 gives Left
        ' 525, and 525 + 1536 = 2061 exceeds 1920, so Left becomes 384.
        If Left + Width > screenRight Then
            Left = screenRight - Width
        End If
        If Top + Height > screenBottom Then
            Top = screenBottom - Height
        End If
        Me.DefaultSelection = defaultSelection
        Me.Handler = handler
    End Sub
#End Region

#Region "Properties"
    Private _defaultSelection As NcFile = Nothing
    Public Property DefaultSelection As NcFile
        Get
            Return _defaultSelection
        End Get
        Private Set(ByVal value As NcFile)
            _defaultSelection = value
        End Set
    End Property

    Private _handler As NcFiles = Nothing
    Public Property Handler As NcFiles
        Get
            Return _handler
        End Get
        Private Set(ByVal value As NcFiles)
            _handler = value
        End Set
    End Property

    Private _isAccepted As Boolean
    Public Property IsAccepted As Boolean
        Get
            Return _isAccepted
        End Get
        Private Set(ByVal value As Boolean)
            _isAccepted = value
        End Set
    End Property
#End Region

#Region "Accessors"
    Public ReadOnly Property SelectedDncFile As NcFile
        Get
            ' The list rows are DataRowViews over the loaded table. The handler turns the
            ' underlying row into an NcFile using the saved column collection. With no selection
            ' the property returns Nothing.
            Dim selectedView As DataRowView = TryCast(DncFileListView.SelectedItem, DataRowView)
            If selectedView IsNot Nothing Then
                Return Me.Handler.FetchData(selectedView.Row, Me.Columns)
            Else
                Return Nothing
            End If
        End Get
    End Property
#End Region

#Region "Event handlers"
    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Hiding instead of closing keeps the window object and its selection readable by the code
        ' that opened it.
        Me.IsAccepted = True
        Me.Hide()
    End Sub
    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Me.IsAccepted = False
        Me.Hide()
    End Sub
    Private Sub UpdateButton()
        ' OK stays disabled until a row is selected, so accepting always comes with a selection.
        OkButton.IsEnabled = (DncFileListView.SelectedItem IsNot Nothing)
    End Sub
    Private Sub DncFileSelectWindow_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        ' The SFM connection string and the handler's SQL text drive the load. Fill opens and
        ' closes the connection itself. Any failure is shown in a message box, and the list is
        ' left unbound.
        Using cn As New OleDbConnection(GlobalData.MyRoot.Configuration.DbConfig.ConnectionString(DbConfiguration.EDbType.Sfm))
            Dim sql As String = Handler.SqlQueryText
            Debug.Print("Query = " & sql)
            Using da As New OleDbDataAdapter(sql, cn)
                Using ds As New DataSet
                    Try
                        da.Fill(ds, "NcFiles")
                        Dim dt = ds.Tables(0)
                        ' These columns are kept because SelectedDncFile passes them to FetchData
                        ' together with the chosen row.
                        Me.Columns = dt.Columns
                        ' Bind to control
                        DncFileListView.DataContext = ds
                    Catch ex As Exception
                        MessageBox.Show(ex.ToString())
                    End Try
                End Using
            End Using
        End Using
        ' Focus and the OK state are set after the load attempt, whether or not the query
        ' succeeded.
        DncFileListView.Focus()
        UpdateButton()
    End Sub

    Private Sub DncFileListView_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles DncFileListView.SelectionChanged
        UpdateButton()
    End Sub
#End Region

    Private _columns As DataColumnCollection = Nothing
    Public Property Columns As DataColumnCollection
        Get
            Return _columns
        End Get
        Private Set(ByVal value As DataColumnCollection)
            _columns = value
        End Set
    End Property
End Class
