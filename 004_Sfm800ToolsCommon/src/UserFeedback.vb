' Declares the contract a progress display must meet during long data runs: text and count
' updates, messages, a flush, and a hook fired on status changes. The base class itself tracks
' only the run status. That status ends one-way in Failed or Aborted, and the base class reports
' whether the run has reached any terminal state.
Imports System.Drawing

Public MustInherit Class UserFeedback
    ''' <summary>
    ''' Three posting rules, each reachable under two extra names; an alias shares the value of the
    ''' member it equals, so comparisons cannot tell them apart.
    ''' </summary>
    Protected Enum EPostRule
        Start
        Progress
        Finish
        ' Names the feedback classes use: post at once, at most once per time span, or forced.
        None = Start
        UPDATE_RULE = Start
        TimeSpan = Progress
        SHOW_RULE = Progress
        Complete = Finish
        FLUSH_RULE = Finish
    End Enum


    Public Enum EStatus
        NotStarted = 0
        ProcessData

        SaveData
        ''' <summary>
        ''' Terminal states are negative and are the ones IsFinished checks; ProcessData and
        ''' SaveData take 1 and 2.
        ''' </summary>
        Completed = -1
        Failed = -2
        Aborted = -3
    End Enum


    Public MustOverride Sub UpdateIssue(ByVal strText As String)
    Public MustOverride Sub UpdateIssue(ByVal strText As String, ByVal backColor As Color)
    Public MustOverride Sub UpdateStatus(ByVal strText As String)
    Public MustOverride Sub Message(ByVal strMessage As String, Optional ByVal strTitle As String = "")
    Public MustOverride Sub Message(ByVal ex As Exception)
    Public MustOverride Sub UpdateDataItemCount(ByVal item As MEvDataItem, ByVal count As Integer, ByVal total As Integer)
    Public MustOverride Sub UpdateMachineCount(ByVal item As MachineTool, ByVal count As Integer, ByVal total As Integer)
    Public MustOverride Sub UpdateRetrievedRecordCount(ByVal count As Integer)
    Public MustOverride Sub UpdateMergedDataCount(count As Integer, total As Integer)
    Public MustOverride Sub UpdateProcessedSets(ByVal setName As String, ByVal count As Integer, ByVal total As Integer)
    Public MustOverride Sub UpdateProcessedCount(ByVal count As Integer, ByVal total As Integer)
    Public MustOverride Sub UpdateElapsedTimeSegments(ByVal count As Integer)
    Public MustOverride Sub UpdateSavedPoints(ByVal count As Integer, ByVal total As Integer)
    Public MustOverride Sub UpdateFlush()
    Public MustOverride Sub UpdateAfterStatusIdChange()
    Protected MustOverride Sub PostFeedback(ByVal rule As EPostRule)

    Public Property StatusId As EStatus
        Get
            Return _statusId
        End Get
        Set(value As EStatus)
            ' The check reads the old value, so a run can still move into Failed or Aborted from
            ' any other state, including Completed. Each accepted assignment, even to the same
            ' value, calls UpdateAfterStatusIdChange.
            Select Case _statusId
                Case EStatus.Aborted, EStatus.Failed 'One-way only - once aborted or failed, the status stays

                Case Else
                    _statusId = value
                    UpdateAfterStatusIdChange()
            End Select
        End Set
    End Property
    Dim _statusId As EStatus = EStatus.NotStarted

    Public ReadOnly Property IsFinished As Boolean
        Get
            Select Case StatusId
                Case EStatus.Completed, EStatus.Failed, EStatus.Aborted
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property
End Class
