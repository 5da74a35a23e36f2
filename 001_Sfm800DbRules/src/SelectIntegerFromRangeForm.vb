' Modal dialog for picking an integer from 0 up to a maximum, placed so that its lower-right
' corner sits at a given screen point. SelectInteger creates the form, runs SelectFromRange and
' disposes the form. SelectFromRange applies the SelectRules through the Rules property, moves the
' window inside the screen working area, shows it modally and turns DialogResult into a
' SelectIntegerFromRangeResult. OK is enabled only while the chosen value differs from the initial
' one, and any close other than OK yields Invalid status with the initial value.
Partial Public Class SelectIntegerFromRangeForm

  ''' <summary>
  ''' Using disposes the form once the modal dialog returns, so each call works on a fresh window.
  ''' </summary>
  Public Shared Function SelectInteger(ByVal r As SelectRules) As SelectIntegerFromRangeResult

    Using obj As New SelectIntegerFromRangeForm()

      Return obj.SelectFromRange(r)

    End Using

  End Function

  Partial Public Class SelectRules

    ''' <summary>
    ''' Values are stored exactly as given. Callers must keep initialValue within 0 to maximumValue,
    ''' because the form assigns it to a NumericUpDown whose Value setter rejects out-of-range
    ''' numbers.
    ''' </summary>
    Public Shared Function Create( _
      ByVal title As String, _
      ByVal lowerRight As System.Windows.Point, _
      ByVal maximumValue As Integer, _
      ByVal initialValue As Integer _
    ) As SelectRules

      Return New SelectRules(title, lowerRight, maximumValue, initialValue)

    End Function

    ''' <summary>
    ''' Every field keeps its default: a Nothing title, the origin point, and 0 for both maximum and
    ''' initial value.
    ''' </summary>
    Public Shared Function CreateEmpty() As SelectRules

      Return New SelectRules()

    End Function

    Public Property Title As String
      Get
        Return _title
      End Get
      Private Set(ByVal value As String)
        _title = value
      End Set
    End Property

    Public Property LowerRight As System.Windows.Point
      Get
        Return _lowerRight
      End Get
      Private Set(ByVal value As System.Windows.Point)
        _lowerRight = value
      End Set
    End Property

    Public Property InitialValue As Integer
      Get
        Return _initialValue
      End Get
      Private Set(ByVal value As Integer)
        _initialValue = value
      End Set
    End Property

    Public Property MaximumValue As Integer
      Get
        Return _maximumValue
      End Get
      Private Set(ByVal value As Integer)
        _maximumValue = value
      End Set
    End Property

    ''' <summary>
    ''' The lower bound is fixed at 0 and cannot be set.
    ''' </summary>
    Public ReadOnly Property MinimumValue As Integer
      Get
        Return 0
      End Get
    End Property

    Private _title As String
    Private _lowerRight As System.Windows.Point
    Private _initialValue As Integer
    Private _maximumValue As Integer

  End Class

  Public Sub New()

    InitializeComponent()

  End Sub

  ''' <summary>
  ''' Starts with an empty rules object so that Rules is never Nothing before the first request is
  ''' applied.
  ''' </summary>
  Private _rules As SelectRules = SelectRules.CreateEmpty()

  Private Property Rules As SelectRules
    Get
      Return _rules
    End Get
    Set(ByVal value As SelectRules)

      If value Is Nothing Then
        _rules = SelectRules.CreateEmpty
      End If
      _rules = value

      Text = value.Title
      MaximumValueLabel.Text = String.Format("Maximum Value: {0}", value.MaximumValue)
      MinimumValueLabel.Text = String.Format("Minimum Value: {0}", value.MinimumValue)

      ' Minimum and Maximum are set before Value, so the initial value is checked against the new
      ' range and not the previous one.
      ValueNumericUpDown.Minimum = value.MinimumValue
      ValueNumericUpDown.Maximum = value.MaximumValue
      ValueNumericUpDown.Value = value.InitialValue

    End Set
  End Property

  Private Function SelectFromRange(ByVal r As SelectRules) As SelectIntegerFromRangeResult

    Dim x As Integer
    Dim y As Integer

    ' Stays Invalid. It is the status for both an ignored Nothing request and a dialog closed
    ' without OK.
    Dim statusCode As SpecifyValueResult.StatusCode = SpecifyValueResult.StatusCode.Invalid
    Dim dateReceived As Date = Date.MinValue
    Dim screenRcct As System.Drawing.Rectangle

    ' A Nothing request returns Invalid with value 0, and the form is never shown.
    If r Is Nothing Then
      ' Ignore request
      Return SelectIntegerFromRangeResult.Create(statusCode, 0)
    End If

    'Properties and layout

    Rules = r
    screenRcct = My.Computer.Screen.WorkingArea

    ' The form's size is subtracted so that its lower-right corner lands on the point. For
    ' example, a point of (500, 400) with a 300x200 form gives a location of (200, 200); a point X
    ' of 100 gives -200, which is clamped to the working area's left edge. Only the left and top
    ' edges are clamped.
    x = CInt(r.LowerRight.X) - Me.Width
    If x < screenRcct.Left Then
      x = screenRcct.Left
    End If

    y = CInt(r.LowerRight.Y) - Me.Height
    If y < screenRcct.Top Then
      y = screenRcct.Top
    End If
    Me.Location = New System.Drawing.Point(x, y)

    ' Assigning Value raises ValueChanged only when the number actually changes, so the buttons
    ' are set explicitly here before the form is shown.
    UpdateButtons()

    'Show the form
    ShowDialog()

    'Process the result

    Select Case DialogResult

      ' Only OK reports Valid, with the spinner's Decimal value converted to Integer.
      Case DialogResult.OK
        Return _
          SelectIntegerFromRangeResult.Create(
            SpecifyValueResult.StatusCode.Valid,
            CInt(ValueNumericUpDown.Value)
          )
      Case Else
        ' Cancel or closing the window returns Invalid together with the original initial value,
        ' not whatever the spinner showed.
        Return SelectIntegerFromRangeResult.Create(statusCode, r.InitialValue)
    End Select

  End Function

  Private Sub ValueNumericUpDown_ValueChanged( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
  ) Handles ValueNumericUpDown.ValueChanged

    UpdateButtons()

  End Sub

  Private Sub UpdateButtons()

    ' For example, with an initial value of 5 and the spinner at 5, OK is disabled and the other
    ' button reads Close; moving the spinner to 6 enables OK and relabels that button Cancel.
    OkButton.Enabled = Not ValueNumericUpDown.Value.Equals(Rules.InitialValue)

    If OkButton.Enabled Then
      CloseButton.Text = "&Cancel"
    Else
      CloseButton.Text = "&Close"
    End If

  End Sub

  Private Sub OkButton_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
  ) Handles OkButton.Click

    DialogResult = Windows.Forms.DialogResult.OK
    Me.Close()

  End Sub

  Private Sub CloseButton_Click( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs _
  ) Handles CloseButton.Click

    DialogResult = Windows.Forms.DialogResult.Cancel
    Me.Close()

  End Sub

End Class
