''' <summary>
''' Holds a StringBuilder that callers fill with a machine-day summary.
''' </summary>
Public Class ChtMachineDaySummaryText
  Private _stringBuilder As New Text.StringBuilder
  Public ReadOnly Property SB() As System.Text.StringBuilder
    Get
      Return _stringBuilder
    End Get
  End Property
End Class
