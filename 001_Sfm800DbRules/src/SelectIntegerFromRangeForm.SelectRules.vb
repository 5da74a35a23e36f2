Partial Public Class SelectIntegerFromRangeForm

  Partial Public Class SelectRules

    ''' <summary>
    ''' Used by CreateEmpty: no title, a maximum and initial value of 0.
    ''' </summary>
    Private Sub New()
    End Sub

    Private Sub New(ByVal title As String, ByVal lowerRight As System.Windows.Point, _
                    ByVal maximumValue As Integer, ByVal initialValue As Integer)
      Me.Title = title
      Me.LowerRight = lowerRight
      Me.MaximumValue = maximumValue
      Me.InitialValue = initialValue
    End Sub

  End Class

End Class
