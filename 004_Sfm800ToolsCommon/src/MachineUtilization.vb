''' <summary>
''' Holds one machine's cycle count, cycle time and idle time, and exposes them per series so a
''' caller can get a label, a duration and tooltip text by passing an EUtilizationSeriesId value.
''' SeriesName, SeriesTimeSpan and the default ToolTip property each switch on the same two enum
''' values and fall back for any other value. XValue is stored and returned without being used by
''' the other members.
''' </summary>
Public Class MachineUtilization

    Private m_strMachineName As String = ""
    Private m_intCycleCount As Integer = 0
    Private m_tsCycleTime As TimeSpan = TimeSpan.Zero
    Private m_tsIdleTime As TimeSpan = TimeSpan.Zero

    Private m_dblXValue As Double

    Public Property MachineName() As String
        Get
            Return m_strMachineName
        End Get
        Set(ByVal value As String)
            ' Trims leading and trailing white space; assigning Nothing throws, because Trim is
            ' called on it.
            m_strMachineName = value.Trim
        End Set
    End Property

    Public Property CycleCount() As Integer
        Get
            Return m_intCycleCount
        End Get
        Set(ByVal value As Integer)
            m_intCycleCount = value
        End Set
    End Property

    Public Property CycleTime() As TimeSpan
        Get
            Return m_tsCycleTime
        End Get
        Set(ByVal value As TimeSpan)
            m_tsCycleTime = value
        End Set
    End Property

    Public Property IdleTime() As TimeSpan
        Get
            Return m_tsIdleTime
        End Get
        Set(ByVal value As TimeSpan)
            m_tsIdleTime = value
        End Set
    End Property

    Public Enum EUtilizationSeriesId
        IdleTime
        CycleTime
    End Enum

    ''' <summary>
    ''' For a value outside the enum, such as CType(5, EUtilizationSeriesId), the fallback gives
    ''' "Series 5".
    ''' </summary>
    Public Shared Function SeriesName(ByVal enmSeries As EUtilizationSeriesId) As String
        Select Case enmSeries
            Case EUtilizationSeriesId.CycleTime
                Return "Cycle Time"
            Case EUtilizationSeriesId.IdleTime
                Return "Idle Time"
            Case Else
                Return "Series " & CInt(enmSeries)
        End Select
    End Function

    Public ReadOnly Property SeriesTimeSpan(ByVal enmSeries As EUtilizationSeriesId) _
        As TimeSpan
        Get
            Select Case enmSeries
                Case EUtilizationSeriesId.CycleTime
                    Return CycleTime
                Case EUtilizationSeriesId.IdleTime
                    Return IdleTime
                Case Else
                    Return TimeSpan.Zero
            End Select
        End Get
    End Property

    Public Property XValue() As Double
        Get
            Return m_dblXValue
        End Get
        Set(ByVal value As Double)
            m_dblXValue = value
        End Set
    End Property

    ''' <summary>
    ''' Being the default property, mu(EUtilizationSeriesId.CycleTime) returns this text. Example: a
    ''' CycleTime of 1 hour 30 minutes with CycleCount 3 gives "01:30:00 (3 cycles)".
    ''' </summary>
    Default Public ReadOnly Property [ToolTip](ByVal enmSeries As EUtilizationSeriesId) As String
        Get

            Select Case enmSeries

                Case EUtilizationSeriesId.CycleTime

                    Dim strToolTip As New System.Text.StringBuilder

                    ' A negative count shows only the time, 1 uses the singular, and 0 falls to
                    ' Case Else and reads "(0 cycles)".
                    Select Case CycleCount
                        Case Is < 0
                            strToolTip.Append(CycleTime.ToString)
                        Case 1
                            strToolTip.AppendFormat("{0} (1 cycle)", CycleTime.ToString)
                        Case Else
                            strToolTip.AppendFormat("{0} ({1} cycles)", CycleTime.ToString, CycleCount)
                    End Select

                    Return strToolTip.ToString

                Case EUtilizationSeriesId.IdleTime
                    Return IdleTime.ToString

                Case Else
                    ' Any other value renders TimeSpan.Zero as "00:00:00", matching the fallback
                    ' of SeriesTimeSpan.
                    Return TimeSpan.Zero.ToString

            End Select

        End Get
    End Property


End Class
