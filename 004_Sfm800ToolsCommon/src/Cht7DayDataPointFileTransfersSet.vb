' Keeps one Cht7DayDataPointFileTransfers per file transfer id. Each group is created on the first
' request for its id, so later data points with the same id reach the same group.
Option Explicit On
Option Infer Off
Option Strict On

''' <summary>
'''  The file transfers of a 7 day chart, keyed by file transfer id.
''' </summary>
Public Class Cht7DayDataPointFileTransfersSet

    Private Sub New()
        MyBase.New()
    End Sub

    Public Shared Function Create() As Cht7DayDataPointFileTransfersSet
        Return New Cht7DayDataPointFileTransfersSet()
    End Function

    ''' <summary>
    ''' Only looks up or creates the group; callers must still Add dp to it. The categories argument
    ''' is used only when the group is first created. The dictionary compares keys case-sensitively,
    ''' so ids that differ only in case get separate groups. A blank id makes Create throw here.
    ''' </summary>
    Public Function GetFileTransfers(ByVal dp As NcFileTransferDataPoint, _
                                     ByVal categories As Cht7DayDataCategories) _
                                     As Cht7DayDataPointFileTransfers
        If (dp Is Nothing) Then
            Return Nothing
        Else
            Dim id As String = dp.HistoryRecord.FileTransferId
            Dim ft As Cht7DayDataPointFileTransfers = Nothing
            If (MyDictionary.Keys.Contains(id)) Then
                ft = MyDictionary.Item(id)
            Else
                ft = Cht7DayDataPointFileTransfers.Create(id, categories)
                If (ft IsNot Nothing) Then
                    MyDictionary.Add(id, ft)
                End If
            End If
            Return ft
        End If
    End Function

    Private ReadOnly MyDictionary As New Dictionary(Of String, Cht7DayDataPointFileTransfers)

End Class ' Cht7DayDataPointFileTransfersSet
