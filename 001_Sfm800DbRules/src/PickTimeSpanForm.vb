' Shows a modal dialog where the user picks a time span with up-down controls for days, hours,
' minutes and seconds, and returns it with a status. A caller builds a PickerRules with title,
' position, precision, bounds and starting value, then calls Pick, which creates the form, copies
' the rules into its private properties, places it on screen and waits in ShowDialog. Each
' property setter and each up-down change reads the controls back into a TimeSpan and enables OK
' only while it lies within Shortest and Longest. Units finer than Precision are hidden and count
' as zero, both when the controls are filled and when they are read back.
Imports System.Windows.Forms
Imports System.Drawing

Public Class PickTimeSpanForm
    ''' <summary>
    ''' Holds the caller's settings for one pick; every setter is private, so the values are fixed
    ''' by the constructor.
    ''' </summary>
    Public Class PickerRules
        ''' <summary>
        ''' Units are numbered from coarsest to finest, so a precision includes every unit with an
        ''' equal or smaller number; the singular names are aliases with the same values.
        ''' </summary>
        Public Enum ETimeUnits
            Days = 0
            Hours = 1
            Minutes = 2
            Seconds = 3
            Day = Days
            Hour = Hours
            Minute = Minutes
        End Enum

        ''' <summary>
        ''' No checks are made here; an InitialValue outside Shortest..Longest is later ignored by
        ''' SetCurrentValue, which leaves the controls at their designer values.
        ''' </summary>
        Public Sub New(ByVal title As String, ByVal lowerRight As Windows.Point, ByVal precision As ETimeUnits,
                       ByVal shortest As TimeSpan, ByVal longest As TimeSpan, ByVal initialValue As TimeSpan)
            Me.Title = title
            Me.LowerRight = lowerRight
            Me.Precision = precision
            Me.Shortest = shortest
            Me.Longest = longest
            Me.InitialValue = initialValue
        End Sub

        Public Property Title As String
            Get
                Return Me._title
            End Get
            Private Set(value As String)
                Me._title = value
            End Set
        End Property
        Private _title As String

        ''' <summary>
        ''' The screen point where the dialog's lower-right corner should land; X and Y are Doubles
        ''' and are converted to Integer when the form is placed.
        ''' </summary>
        Public Property LowerRight As Windows.Point
            Get
                Return Me._lowerRight
            End Get
            Private Set(value As Windows.Point)
                Me._lowerRight = value
            End Set
        End Property
        Private _lowerRight As Windows.Point

        Public Property Precision As PickTimeSpanForm.PickerRules.ETimeUnits
            Get
                Return Me._precision
            End Get
            Private Set(value As PickTimeSpanForm.PickerRules.ETimeUnits)
                Me._precision = value
            End Set
        End Property
        Private _precision As PickTimeSpanForm.PickerRules.ETimeUnits

        Public Property Shortest As TimeSpan
            Get
                Return Me._shortest
            End Get
            Private Set(value As TimeSpan)
                Me._shortest = value
            End Set
        End Property
        Private _shortest As TimeSpan


        Public Property Longest As TimeSpan
            Get
                Return Me._longest
            End Get
            Private Set(value As TimeSpan)
                Me._longest = value
            End Set
        End Property
        Private _longest As TimeSpan

        Public Property InitialValue As TimeSpan
            Get
                Return Me._initialValue
            End Get
            Private Set(value As TimeSpan)
                Me._initialValue = value
            End Set
        End Property
        Private _initialValue As TimeSpan
    End Class

    ''' <summary>
    ''' Creates a fresh form per call and disposes it through Using once the modal dialog returns,
    ''' because a form closed after ShowDialog is hidden rather than disposed.
    ''' </summary>
    Public Shared Function Pick(ByVal r As PickTimeSpanForm.PickerRules) As PickTimeSpanResult
        Dim p As PickTimeSpanForm

        p = New PickTimeSpanForm

        Using p
            Return p.PickTimeSpan(r)
        End Using
    End Function

    ''' <summary>
    ''' Returns Invalid with TimeSpan.Zero for null rules, Valid with the picked value on OK, and
    ''' Invalid with the unchanged InitialValue on any other close.
    ''' </summary>
    Private Function PickTimeSpan(ByVal r As PickTimeSpanForm.PickerRules) As PickTimeSpanResult
        Dim status As SpecifyValueResult.StatusCode = SpecifyValueResult.StatusCode.Invalid
        Dim result As TimeSpan = TimeSpan.Zero

        If r Is Nothing Then
            'class caller did a bad job
            Return PickTimeSpanResult.Create(status, result)
        End If

        ' Order matters: Precision first hides unused controls, then Shortest and Longest set the
        ' Days maximum and the range check, and CurrentValue comes last because SetCurrentValue
        ' rejects values outside the bounds.
        Me.Text = r.Title
        Me.Precision = r.Precision
        Me.Shortest = r.Shortest
        Me.Longest = r.Longest
        Me.CurrentValue = r.InitialValue


        Dim screenSize As Rectangle
        screenSize = My.Computer.Screen.WorkingArea 'exclude taskbar
        ' The form's lower-right corner is aimed at LowerRight, clamped only at the working area's
        ' left and top; with LowerRight (300, 200) and a 400x250 form, left -100 and top -50 both
        ' become the working area's edges.
        Dim left As Integer = (Convert.ToInt32(r.LowerRight.X) - Me.Width)
        If left < screenSize.Left Then
            left = screenSize.Left
        End If
        Dim top As Integer = (Convert.ToInt32(r.LowerRight.Y) - Me.Height)
        If top < screenSize.Top Then
            top = screenSize.Top
        End If
        Me.Location = New Point(left, top)

        ' Blocks until OK, Cancel or any other close sets DialogResult.
        Me.ShowDialog()
        If (Me.DialogResult = Windows.Forms.DialogResult.OK) Then
            Return PickTimeSpanResult.Create(SpecifyValueResult.StatusCode.Valid, Me.CurrentValue)
        Else
            'treat as cancel, regardless of what actually happened
            Return PickTimeSpanResult.Create(status, r.InitialValue)
        End If

    End Function

    ''' <summary>
    ''' Setting it shows the matching controls and re-runs the OK check; the default Seconds shows
    ''' all four units.
    ''' </summary>
    Private Property Precision As PickTimeSpanForm.PickerRules.ETimeUnits
        Get
            Return Me._precision
        End Get
        Set(value As PickTimeSpanForm.PickerRules.ETimeUnits)
            Me._precision = value
            Me.HandlePrecisionChanged()
            Me.HandleValueChanged()
        End Set
    End Property
    Private _precision As PickTimeSpanForm.PickerRules.ETimeUnits = PickTimeSpanForm.PickerRules.ETimeUnits.Seconds

    Private Property Shortest As TimeSpan
        Get
            Return Me._shortest
        End Get
        Set(value As TimeSpan)
            Me._shortest = value
            Me.ShortestTimeSpanTextBox.Text = value.ToString
            'we only show days, hours, minutes, and seconds...a shortest with
            'milliseconds can possibly have no other readout
            Me.HandleValueChanged()
        End Set
    End Property
    Private _shortest As TimeSpan = TimeSpan.Zero


    Private Property Longest As TimeSpan
        Get
            Return Me._longest
        End Get
        Set(value As TimeSpan)
            Me._longest = value
            Me.LongestTimeSpanTextBox.Text = value.ToString
            ' Caps the Days control at Longest's whole days; the hour, minute and second controls
            ' keep their designer limits.
            Me.DaysNumericUpDown.Maximum = value.Days
            'we only show days, hours, minutes, and seconds...a shortest with
            'milliseconds can possibly have no other readout
            Me.HandleValueChanged()
        End Set
    End Property
    Private _longest As TimeSpan = TimeSpan.MaxValue

    ''' <summary>
    ''' Not backed by a field: the getter rebuilds the value from the controls each time, and the
    ''' setter writes into them.
    ''' </summary>
    Public Property CurrentValue As TimeSpan
        Get
            Return Me.EvaluateCurrentValue
        End Get
        Set(value As TimeSpan)
            Me.SetCurrentValue(value)
        End Set
    End Property

    ''' <summary>
    ''' Copies the whole-unit parts of value into the controls and zeroes units finer than
    ''' Precision; milliseconds are dropped. With precision Hours, 2.05:30:00 shows 2 days and 5
    ''' hours and reads back as 2.05:00:00. Each assignment raises ValueChanged, so the OK check
    ''' runs on partly updated controls.
    ''' </summary>
    Private Sub SetCurrentValue(ByVal value As TimeSpan)
        Dim tu As PickerRules.ETimeUnits

        If value < Me.Shortest Or value > Me.Longest Then
            'this is a programming error
            Exit Sub
        End If

        ' Enum.GetValues also returns the alias entries, so Days, Hours and Minutes come up twice;
        ' repeating the same assignment changes nothing.
        For Each tu In [Enum].GetValues(GetType(PickTimeSpanForm.PickerRules.ETimeUnits))
            Select Case tu
                Case PickTimeSpanForm.PickerRules.ETimeUnits.Days

                    Select Case Me.Precision
                        Case PickerRules.ETimeUnits.Days,
                            PickerRules.ETimeUnits.Hours,
                            PickerRules.ETimeUnits.Minutes,
                            PickerRules.ETimeUnits.Seconds
                            ' NumericUpDown throws when Value falls outside its Minimum and
                            ' Maximum. Maximum follows Longest, so value.Days fits; Minimum 0
                            ' rules out negative spans.
                            Me.DaysNumericUpDown.Value = value.Days

                        Case Else
                            Me.DaysNumericUpDown.Value = 0
                    End Select


                Case PickTimeSpanForm.PickerRules.ETimeUnits.Hours

                    Select Case Me.Precision
                        Case PickerRules.ETimeUnits.Hours,
                            PickerRules.ETimeUnits.Minutes,
                            PickerRules.ETimeUnits.Seconds
                            Me.HoursNumericUpDown.Value = value.Hours

                        Case Else
                            Me.HoursNumericUpDown.Value = 0
                    End Select

                Case PickTimeSpanForm.PickerRules.ETimeUnits.Minutes

                    Select Case Me.Precision
                        Case PickerRules.ETimeUnits.Minutes,
                            PickerRules.ETimeUnits.Seconds
                            Me.MinutesNumericUpDown.Value = value.Minutes

                        Case Else
                            Me.MinutesNumericUpDown.Value = 0
                    End Select

                Case PickTimeSpanForm.PickerRules.ETimeUnits.Seconds

                    Select Case Me.Precision
                        Case PickerRules.ETimeUnits.Seconds
                            Me.SecondsNumericUpDown.Value = value.Seconds

                        Case Else
                            Me.SecondsNumericUpDown.Value = 0
                    End Select
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Reads only the units Precision shows, so hidden controls count as zero. The TimeSpan
    ''' constructor normalises the parts, so 0 days and 30 hours would become 1.06:00:00.
    ''' </summary>
    Private Function EvaluateCurrentValue() As TimeSpan
        Dim tu As PickerRules.ETimeUnits

        Dim valDays As Integer = 0
        Dim valHours As Integer = 0
        Dim valMinutes As Integer = 0
        Dim valSeconds As Integer = 0

        For Each tu In [Enum].GetValues(GetType(PickTimeSpanForm.PickerRules.ETimeUnits))
            Select Case tu
                Case PickTimeSpanForm.PickerRules.ETimeUnits.Days

                    Select Case Me.Precision
                        Case PickerRules.ETimeUnits.Days,
                            PickerRules.ETimeUnits.Hours,
                            PickerRules.ETimeUnits.Minutes,
                            PickerRules.ETimeUnits.Seconds
                            valDays = Decimal.ToInt32(Me.DaysNumericUpDown.Value)

                    End Select


                Case PickTimeSpanForm.PickerRules.ETimeUnits.Hours

                    Select Case Me.Precision
                        Case PickerRules.ETimeUnits.Hours,
                            PickerRules.ETimeUnits.Minutes,
                            PickerRules.ETimeUnits.Seconds
                            valHours = Decimal.ToInt32(Me.HoursNumericUpDown.Value)

                    End Select

                Case PickTimeSpanForm.PickerRules.ETimeUnits.Minutes

                    Select Case Me.Precision
                        Case PickerRules.ETimeUnits.Minutes,
                            PickerRules.ETimeUnits.Seconds
                            valMinutes = Decimal.ToInt32(Me.MinutesNumericUpDown.Value)

                    End Select

                Case PickTimeSpanForm.PickerRules.ETimeUnits.Seconds

                    Select Case Me.Precision
                        Case PickerRules.ETimeUnits.Seconds
                            valSeconds = Decimal.ToInt32(Me.SecondsNumericUpDown.Value)

                    End Select
            End Select
        Next

        Return New TimeSpan(valDays, valHours, valMinutes, valSeconds)
    End Function

    ''' <summary>
    ''' Both bounds are inclusive. Because the read-back drops finer units, a Shortest of 2.05:10:00
    ''' with precision Hours makes the truncated 2.05:00:00 fail and leaves OK disabled.
    ''' </summary>
    Private Function ValidateValue(ByVal value As TimeSpan) As Boolean
        'range
        If value < Me.Shortest Then Return False
        If value > Me.Longest Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Each finer precision adds one unit to the coarser ones; a value outside the four units
    ''' leaves every control hidden.
    ''' </summary>
    Private Sub HandlePrecisionChanged()
        Dim showDays As Boolean = False
        Dim showHours As Boolean = False
        Dim showMinutes As Boolean = False
        Dim showSeconds As Boolean = False

        Select Case Me.Precision
            Case PickerRules.ETimeUnits.Days
                showDays = True
            Case PickerRules.ETimeUnits.Hours
                showDays = True
                showHours = True
            Case PickerRules.ETimeUnits.Minutes
                showDays = True
                showHours = True
                showMinutes = True
            Case PickerRules.ETimeUnits.Seconds
                showDays = True
                showHours = True
                showMinutes = True
                showSeconds = True
        End Select

        Me.DaysLabel.Visible = showDays
        Me.DaysNumericUpDown.Visible = showDays
        Me.HoursLabel.Visible = showHours
        Me.HoursNumericUpDown.Visible = showHours
        Me.MinutesLabel.Visible = showMinutes
        Me.MinutesNumericUpDown.Visible = showMinutes
        Me.SecondsLabel.Visible = showSeconds
        Me.SecondsNumericUpDown.Visible = showSeconds
    End Sub

    ''' <summary>
    ''' Runs after every setter and every control change; during PickTimeSpan it can run before
    ''' Shortest and Longest are set, when they still hold Zero and MaxValue.
    ''' </summary>
    Private Sub HandleValueChanged()
        'enable OK button if the value is valid
        Me.cmdOk.Enabled = Me.ValidateValue(Me.CurrentValue)
    End Sub

    Private Sub cmdOk_Click(sender As Object, e As System.EventArgs) Handles cmdOk.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' One handler serves all four up-down controls, so any edit re-runs the OK check.
    ''' </summary>
    Private Sub MinutesNumericUpDown_ValueChanged(sender As Object, e As System.EventArgs) Handles MinutesNumericUpDown.ValueChanged,
            DaysNumericUpDown.ValueChanged, HoursNumericUpDown.ValueChanged, SecondsNumericUpDown.ValueChanged
        Me.HandleValueChanged()
    End Sub

    Private Sub DaysNumericUpDown_GotFocus(sender As Object, e As System.EventArgs) Handles DaysNumericUpDown.GotFocus
        'select all the digits, but not the minus sign if negative
        Dim n As NumericUpDown
        n = TryCast(sender, NumericUpDown)
        If n Is Nothing Then
            'signature doesn't match
        Else
            ' For -12 start is 1 and the length is 2, selecting "12"; only the Days control is
            ' wired to this handler.
            Dim start As Integer = If(n.Value < 0, 1, 0)
            n.Select(start, n.Value.ToString.Length - start)
        End If

    End Sub
End Class

''' <summary>
''' The picker's result: the status kept by the base class plus the picked TimeSpan.
''' </summary>
Public Class PickTimeSpanResult
    Inherits SpecifyValueResult

    Public Property Value As TimeSpan
        Get
            Return Me._value
        End Get
        Private Set(value As TimeSpan)
            Me._value = value
        End Set
    End Property
    Private _value As TimeSpan = TimeSpan.MinValue

    ''' <summary>
    ''' Private, so instances only come from Create.
    ''' </summary>
    Private Sub New(ByVal status As SpecifyValueResult.StatusCode, ByVal value As TimeSpan)
        MyBase.New(status)
        Me.Value = value
    End Sub

    Public Shared Function Create(ByVal status As SpecifyValueResult.StatusCode, ByVal value As TimeSpan) As PickTimeSpanResult
        ' An undefined status code is replaced by Invalid with TimeSpan.Zero, discarding the
        ' passed value.
        If [Enum].IsDefined(GetType(SpecifyValueResult.StatusCode), status) Then
            Return New PickTimeSpanResult(status, value)
        Else
            Return New PickTimeSpanResult(SpecifyValueResult.StatusCode.Invalid, TimeSpan.Zero)
        End If
    End Function
End Class
