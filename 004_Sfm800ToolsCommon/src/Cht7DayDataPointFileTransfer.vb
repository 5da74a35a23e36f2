' Wraps a single NcFileTransferDataPoint so that a 7 day chart can hold it as a file transfer
' point. Instances are made only through the shared Create factory, which refuses a missing data
' point. The wrapped point cannot be replaced after construction.
Option Explicit On
Option Infer Off
Option Strict On

''' <summary>
'''  A single file transfer data point for a 7 day chart.
''' </summary>
Public Class Cht7DayDataPointFileTransfer
    Private Sub New()
        MyBase.New()
    End Sub
    Private Sub New(ByVal dp As NcFileTransferDataPoint)
        MyBase.New()
        Me.DataPoint = dp
    End Sub
    ''' <summary>
    ''' Returns Nothing rather than throwing when dp is Nothing, so callers such as the Add methods
    ''' must check the result.
    ''' </summary>
    Public Shared Function Create(ByVal dp As NcFileTransferDataPoint) As Cht7DayDataPointFileTransfer
        If (dp IsNot Nothing) Then
            Return New Cht7DayDataPointFileTransfer(dp)
        Else
            Return Nothing
        End If
    End Function
    Public Property DataPoint As NcFileTransferDataPoint
        Get
            Return _DataPoint
        End Get
        Private Set(ByVal value As NcFileTransferDataPoint)
            _DataPoint = value
        End Set
    End Property
    Private _DataPoint As NcFileTransferDataPoint = Nothing
End Class ' Cht7DayDataPointFileTransfer
