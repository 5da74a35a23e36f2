' A modal dialog lets the user choose a date and time within a range. Pick creates the form, and
' PickDateTime applies a PickerRules object: it sets the title, the bounds and the starting value,
' places the form, shows it modally and returns a PickDateTimeResult. The value is split across a
' date picker and a time picker. Any change to either picker or either bound reruns the range
' check that enables OK. The result has Valid status only when the dialog closes through OK.
Option Strict On
Option Explicit On 
Option Infer Off
Imports System.Windows
Imports System.Windows.Forms

Public Class DateTimePickerForm

    ''' <summary>
    ''' Settings for one dialog. The setters are private, so values are fixed once the constructor
    ''' has run.
    ''' </summary>
    Public Class PickerRules
        Private _title As String
        Private _lowerRight As System.Windows.Point
        Private _earliest As Date
        Private _latest As Date
        Private _initialValue As Date

        Public Sub New(ByVal title As String, ByVal lowerRight As System.Windows.Point, ByVal earliest As Date,
                       ByVal latest As Date, ByVal initialValue As Date)
            Me.Title = title
            Me.LowerRight = lowerRight
            Me.Earliest = earliest
            Me.Latest = latest
            Me.InitialValue = initialValue
        End Sub

        Public Property Title As String
            Get
                Return _title
            End Get
            Private Set(value As String)
                _title = value
            End Set
        End Property

        Public Property LowerRight As System.Windows.Point
            Get
                Return _lowerRight
            End Get
            Private Set(value As System.Windows.Point)
                _lowerRight = value
            End Set
        End Property

        Public Property Earliest As Date
            Get
                Return _earliest
            End Get
            Private Set(value As Date)
                _earliest = value
            End Set
        End Property

        Public Property Latest As Date
            Get
                Return _latest
            End Get
            Private Set(value As Date)
                _latest = value
            End Set
        End Property

        Public Property InitialValue As Date
            Get
                Return _initialValue
            End Get
            Private Set(value As Date)
                _initialValue = value
            End Set
        End Property
    End Class

    ' Pick a date and time
    Private Function PickDateTime(ByVal r As PickerRules) As PickDateTimeResult
        Dim x, y As Integer

        ' FinalStatus stays Invalid, and it is returned both for Nothing rules and for a dialog
        ' that was not confirmed.
        Dim FinalStatus As SpecifyValueResult.StatusCode = SpecifyValueResult.StatusCode.Invalid
        Dim FinalValue As Date = Date.MinValue

        If r Is Nothing Then
            Return PickDateTimeResult.Create(FinalStatus, FinalValue)
        End If

        Me.Text = r.Title

        ' Each bound setter rechecks the pickers' current value. Setting CurrentValue last lets
        ' any resulting ValueChanged check run with both bounds in place.
        EarliestValue = r.Earliest
        LatestValue = r.Latest
        CurrentValue = r.InitialValue

        ' adjust form so it does not display past the edge of the desktop
        Dim screenSize As System.Drawing.Rectangle = My.Computer.Screen.WorkingArea
        ' These lines put the form's lower-right corner at r.LowerRight, clamped only at the
        ' working area's left and top edges. For example, with LowerRight (300,200) and a 400x250
        ' form, x=-100 and y=-50 both clamp to the working area's left and top.
        x = Convert.ToInt32(r.LowerRight.X) - Me.Width
        If x < screenSize.Left Then
            x = screenSize.Left
        End If
        y = Convert.ToInt32(r.LowerRight.Y) - Me.Height
        If y < screenSize.Top Then
            y = screenSize.Top
        End If
        Me.Location = New System.Drawing.Point(x, y)

        ' ShowDialog blocks until a button sets DialogResult. Closing the window any other way
        ' takes the non-OK branch.
        Me.ShowDialog()
        If Me.DialogResult = System.Windows.Forms.DialogResult.OK Then
            Return PickDateTimeResult.Create(SpecifyValueResult.StatusCode.Valid, CurrentValue)
        Else
            ' When the dialog is not confirmed, the caller gets the initial value back with
            ' Invalid status.
            Return PickDateTimeResult.Create(FinalStatus, r.InitialValue)
        End If
    End Function


    Public Shared Function Pick(ByVal r As PickerRules) As PickDateTimeResult
        ' Using disposes the form even though the result is returned from inside the block.
        Using form As New DateTimePickerForm
            Return form.PickDateTime(r)
        End Using
    End Function

    Private Sub dtpDate_ValueChanged(sender As Object, e As EventArgs) Handles dtpDate.ValueChanged
        HandleValueChanged()
    End Sub

    Private Property CurrentValue As Date
        Get
            ' The date part comes from dtpDate and the time of day from dtpTime. The date part of
            ' dtpTime is ignored.
            Return dtpDate.Value.Date.Add(dtpTime.Value.TimeOfDay)
        End Get
        Set

            dtpDate.Value = value.Date
            ' The time picker gets today's date plus the time, since only its TimeOfDay is read
            ' back.
            dtpTime.Value = Date.Today.Add(value.TimeOfDay)
        End Set
    End Property

    Private Property LatestValue As Date
        Get
            Return _latestValue
        End Get
        Set
            _latestValue = value
            ' The bound is shown in the textbox using the default culture format.
            LatestDateAndTimeTextBox.Text = value.ToString
            HandleValueChanged()
        End Set
    End Property

    Private Property EarliestValue As Date
        Get
            Return _earliestValue
        End Get
        Set
            _earliestValue = value
            EarliestDateAndTimeTextBox.Text = value.ToString
            HandleValueChanged()
        End Set
    End Property

    ' Return True if current form value is valid
    Private Function ValidateValue(ByVal value As Date) As Boolean
        ' Both bounds are inclusive: a value equal to Earliest or Latest passes.
        If value < EarliestValue Then
            Return False
        End If
        If value > LatestValue Then
            Return False
        End If
        Return True
    End Function

    Private Sub dtpTime_ValueChanged(sender As Object, e As EventArgs) Handles dtpTime.ValueChanged
        HandleValueChanged()
    End Sub

    Private Sub HandleValueChanged()
        ' OK can be clicked only while the combined value lies within the bounds.
        cmdOk.Enabled = ValidateValue(CurrentValue)
    End Sub

    Private _currentValue As Date = Date.MinValue
    ''' <summary>
    ''' These defaults accept every value until PickDateTime assigns the real bounds.
    ''' </summary>
    Private _latestValue As Date = Date.MaxValue
    Private _earliestValue As Date = Date.MinValue

    Private Sub cmdOk_Click(sender As Object, e As EventArgs) Handles cmdOk.Click
        ' On a modal form, setting DialogResult already ends ShowDialog, which PickDateTime then
        ' reads.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub


End Class
