' Loads machine tool rows from the Connections table into the base collection and into two lookup
' dictionaries, one keyed by id and one by name, and keeps the three in step through the shadowing
' Clear. Refresh is called from Create, Choose and ItemById. It reloads only on the first call, or
' when TestIsReadyToRefresh finds that more than 300 seconds have passed since the last load.
' Choose refreshes, then shows the selection window modally over this collection and returns its
' result.
Imports System.Data.OleDb
Imports Sfm800DbStructure
Imports Sfm800ToolsCommon

Public Class MachineTools
    Inherits MachineToolsBase

    Private Const _refreshThresholdInSeconds As Long = 300   ' Time is in seconds
    Private _defaultDate As DateTime = DateTime.FromBinary(0)
    Private _lastUpdate As DateTime = DateTime.FromBinary(0)

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The private constructor plus this factory mean every instance has already attempted a load
    ''' before the caller sees it.
    ''' </summary>
    Public Shared Function Create() As MachineTools

        Dim m As New MachineTools

        m.Refresh()

        Return m
    End Function

    Public Class MachineToolsById
        Inherits Dictionary(Of Integer, MachineTool)
    End Class

    Private _byName As New MachineToolsByName
    Public Class MachineToolsByName
        Inherits Dictionary(Of String, MachineTool)
    End Class

    Private _byId As New MachineToolsById
    Public ReadOnly Property ById() As MachineToolsById
        Get
            Return _byId
        End Get
    End Property

    Public ReadOnly Property ByName() As MachineToolsByName
        Get
            Return _byName
        End Get
    End Property

    Public Sub Refresh()

        If Not TestIsReadyToRefresh() Then
            Return
        End If

        Dim t_enter As DateTime = Now
        ' Old entries are dropped before the query runs, so callers never see stale entries mixed
        ' with freshly loaded ones.
        Me.Clear()

        Using conn As New OleDbConnection(GlobalData.MyRoot.Configuration.DbConfig.ConnectionString(DbConfiguration.EDbType.Sfm))

            ' Rows come back sorted by the name column, which sets the order of the base
            ' collection and of the selection list.
            Dim sqlstr As String = String.Format("SELECT * FROM [{0}] ORDER BY [{1}]", Me.TableName, MachineTool.ColumnName(MachineTool.ColumnEnum.Name))
            Using da As New OleDbDataAdapter(sqlstr, conn)

                Using ds As New DataSet
                    Try
                        da.Fill(ds)

                        Dim dt As DataTable = ds.Tables(0)
                        For Each dr As DataRow In dt.Rows

                            Dim t As MachineTool = MachineTool.FetchData(dr, dt.Columns)
                            If Not t Is Nothing Then
                                Me.Add(t)
                                ' Dictionary.Add throws on a repeated id or name; that lands in
                                ' the catch below and empties all three collections.
                                Me.ById.Add(t.Id, t)
                                Me.ByName.Add(t.Name, t)
                            End If
                        Next ' for each Machine Tool row
                    Catch ex As Exception
                        ' Any failure leaves everything empty, never partly loaded. _lastUpdate is
                        ' reset to the default, so the next Refresh loads again.
                        Debug.Print("MDI: Machine tools Refresh failed: " + ex.ToString)
                        Me.Clear()
                        _lastUpdate = _defaultDate
                    End Try
                End Using 'ds
            End Using 'da
        End Using ' conn

        Dim t_leave As DateTime = Now
        Debug.Print("MDI: Machine tools Refresh took " + t_leave.Subtract(t_enter).ToString)
        Debug.Print("MDI: Machine tools Refresh done")
    End Sub

    Private Function TestIsReadyToRefresh() As Boolean
        Dim t_enter As DateTime = DateTime.Now

        ' On the initial condition where _lastUpdate is the default time, fetch machine tool
        If _lastUpdate.Equals(_defaultDate) Then
            _lastUpdate = t_enter
            Return True
        End If

        ' Worked example: a call 200 seconds after the last load returns False. A call 301 seconds
        ' after it reloads and restarts the timer. A call at exactly 300 seconds still returns
        ' False, because the test is strictly greater.
        Dim t_span As TimeSpan = t_enter.Subtract(_lastUpdate)

        If ((t_span.TotalSeconds > _refreshThresholdInSeconds)) Then
            _lastUpdate = t_enter
            Return True
        End If

        Return False
    End Function

    Public Function Choose(ByVal mw As MainWindow, ByVal currentMachineTool As MachineTool) As MachineTool

        Me.Refresh()

        Dim mtw As New MachineToolSelectWindow(mw, currentMachineTool, Me)
        mtw.ShowDialog()
        Dim result As MachineTool = mtw.SelectedMachineTool
        mtw.Close()
        mtw = Nothing

        Return result
    End Function

    Private Const _tableName As String = "Connections"
    Public ReadOnly Property TableName() As String
        Get
            Return _tableName
        End Get
    End Property

    ''' <summary>
    ''' Shadows rather than Overrides, so only calls made through a MachineTools reference also
    ''' clear ById and ByName.
    ''' </summary>
    Public Shadows Sub Clear()
        MyBase.Clear()
        Me.ById.Clear()
        Me.ByName.Clear()
    End Sub

    Public Function ItemById(ByVal intid As Integer) As MachineTool
        Me.Refresh()
        Dim result As MachineTool = Nothing
        Try
            ' A missing id throws KeyNotFoundException, which is swallowed so the method returns
            ' Nothing.
            result = Me.ById.Item(intid)
        Catch
        End Try
        Return result
    End Function
 
End Class
