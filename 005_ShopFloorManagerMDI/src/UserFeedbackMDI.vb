Imports Sfm800ToolsCommon
Imports Sfm800DbStructure.Common

''' <summary>
''' User feedback for the 004 calls of the MDI (most recent event time, saving edited sessions).
''' Those calls are short, so messages are shown in a message box and status and progress go to
''' the debug output only.
''' </summary>
Public Class UserFeedbackMDI
    Inherits UserFeedback

    ''' <summary>
    ''' The constructor is private, so Create is the only way to get an instance.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function Create() As UserFeedbackMDI
        Return New UserFeedbackMDI
    End Function

#Region "MESSAGES"
    Public Overrides Sub Message(strMessage As String, Optional strTitle As String = "")
        ' MsgBox blocks the caller until OK is pressed. With the default title "", the box shows
        ' no caption text of its own.
        MsgBox(strMessage, MsgBoxStyle.OkOnly, strTitle)
    End Sub

    ''' <summary>
    ''' A Nothing exception is ignored.
    ''' </summary>
    Public Overrides Sub Message(ex As Exception)
        ' The text comes from the base class's FormatMessage.
        If ex IsNot Nothing Then
            MsgBox(FormatMessage(ex), MsgBoxStyle.OkOnly, "An error happened")
        End If
    End Sub
#End Region

#Region "STATUS AND PROGRESS"
    Public Overrides Sub UpdateIssue(strText As String)
        Debug.Print("Issue: " & strText)
    End Sub

    ''' <summary>
    ''' backColor is dropped, so both overloads produce the same "Issue:" debug line.
    ''' </summary>
    Public Overrides Sub UpdateIssue(strText As String, backColor As Color)
        UpdateIssue(strText)
    End Sub

    Public Overrides Sub UpdateStatus(strText As String)
        ' Debug.Print is compiled only when DEBUG is defined, so in a release build this and the
        ' other status and progress lines below have no effect.
        Debug.Print("Status: " & strText)
    End Sub

    Public Overrides Sub UpdateDataItemCount(item As MEvDataItem, count As Integer, total As Integer)
        ' item is written through its ToString, so with 3 of 10 done the output reads "Data item
        ' <item>: 3 of 10".
        Debug.Print(String.Format("Data item {0}: {1} of {2}", item, count, total))
    End Sub

    Public Overrides Sub UpdateMachineCount(item As Sfm800ToolsCommon.MachineTool, count As Integer, total As Integer)
        Debug.Print(String.Format("Machine {0}: {1} of {2}", item, count, total))
    End Sub

    Public Overrides Sub UpdateRetrievedRecordCount(count As Integer)
        Debug.Print(String.Format("Records retrieved: {0}", count))
    End Sub

    Public Overrides Sub UpdateMergedDataCount(count As Integer, total As Integer)
        Debug.Print(String.Format("Merged: {0} of {1}", count, total))
    End Sub

    Public Overrides Sub UpdateProcessedSets(setName As String, count As Integer, total As Integer)
        Debug.Print(String.Format("{0}: {1} of {2}", setName, count, total))
    End Sub

    Public Overrides Sub UpdateProcessedCount(count As Integer, total As Integer)
        Debug.Print(String.Format("Processed: {0} of {1}", count, total))
    End Sub

    Public Overrides Sub UpdateElapsedTimeSegments(count As Integer)
        Debug.Print(String.Format("Time segments: {0}", count))
    End Sub

    Public Overrides Sub UpdateSavedPoints(count As Integer, total As Integer)
        Debug.Print(String.Format("Saved: {0} of {1}", count, total))
    End Sub

    ''' <summary>
    ''' This is empty because each update above is printed as soon as it arrives, so nothing is held
    ''' back to flush.
    ''' </summary>
    Public Overrides Sub UpdateFlush()
    End Sub

    Public Overrides Sub UpdateAfterStatusIdChange()
        ' StatusId is read from the base class when it reports a change.
        Debug.Print("Status id: " & StatusId.ToString)
    End Sub

    ''' <summary>
    ''' This is empty, so no post rule leads to any feedback here.
    ''' </summary>
    Protected Overrides Sub PostFeedback(rule As EPostRule)
    End Sub
#End Region
End Class
