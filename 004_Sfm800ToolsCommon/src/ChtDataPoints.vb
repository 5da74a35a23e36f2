' Collects data points without duplicates. As each point is added, it also goes into the
' successful or failed transfer lists according to its own flags.
Imports System.Collections.ObjectModel

Public Class ChtDataPoints
  Private _Points As New List(Of ChtDataPoint)
  Public ReadOnly Property Points As ReadOnlyCollection(Of ChtDataPoint)
    Get
      Return _Points.AsReadOnly
    End Get
  End Property
  Private _SuccessfulTransfers As New List(Of ChtDataPoint)
  Public ReadOnly Property SuccessfulTransfers As ReadOnlyCollection(Of ChtDataPoint)
    Get
      Return _SuccessfulTransfers.AsReadOnly
    End Get
  End Property
  Private _FailedTransfers As New List(Of ChtDataPoint)
  Public ReadOnly Property FailedTransfers As ReadOnlyCollection(Of ChtDataPoint)
    Get
      Return _FailedTransfers.AsReadOnly
    End Get
  End Property
  ''' <summary>
  ''' Duplicates are found with List.Contains; a point whose two flags are both True lands in both
  ''' transfer lists, and one with neither flag lands only in Points.
  ''' </summary>
  Public Sub Add(ByVal dp As ChtDataPoint)
    If Not _Points.Contains(dp) Then _Points.Add(dp)
    If dp.TransferSucceeded AndAlso Not _SuccessfulTransfers.Contains(dp) Then
      _SuccessfulTransfers.Add(dp)
    End If
    If dp.TransferFailed AndAlso Not _FailedTransfers.Contains(dp) Then
      _FailedTransfers.Add(dp)
    End If
  End Sub
End Class
