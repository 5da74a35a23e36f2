' Writes one status row per workstation into the StatusWorkstation table. Update refreshes the
' program instances, then walks every workstation, reports progress through
' Parameters.UpdateSignal and saves each one with the same timestamp. For each workstation, a
' nested StatusPayload subclass records a running or stopped state for each program type plus the
' workstation name. SaveInstancesMakeQueryStrings turns that payload into exists, insert and
' update SQL text, and StatusPayload.SaveRow receives the three statements.
Imports System.Collections.ObjectModel
Imports Sfm800DbStructure
Imports Sfm800DbStructure.Common

Partial Public Class WorkstationStatus
    ''' <summary>
    ''' Both constructors are private, so instances come only from Create, which rejects a null
    ''' parent.
    ''' </summary>
    Private Sub New()
    End Sub
    Private Sub New(parent As Workstations)
        Me.Parent = parent
    End Sub
    Public Overloads Shared Function Create(parent As Workstations) As WorkstationStatus
        If (parent Is Nothing) Then
            Throw New ArgumentNullException("parent")
        End If
        Return New WorkstationStatus(parent)
    End Function

    ''' <summary>
    ''' Set once at construction; the private setter keeps the parent fixed for the object's
    ''' lifetime.
    ''' </summary>
    Private _Parent As Workstations = Nothing
    Public Property Parent As Workstations
        Get
            Return _Parent
        End Get
        Private Set(value As Workstations)
            _Parent = value
        End Set
    End Property

    ''' <summary>
    ''' The time is taken once, so every row written in one pass gets the same LastUpdated value.
    ''' The result is False as soon as one save fails, and the remaining workstations are skipped.
    ''' With no workstations, the result is True.
    ''' </summary>
    Public Function Update(uf As UserFeedback) As Boolean
        Dim updateTime As DateTime = DateTime.Now
        Dim success As Boolean = True
        Dim workstations As ReadOnlyCollection(Of Workstation) = MyData.Workstations.AllItems()
        Dim instances As ProgramInstances = MyData.Instances

        ' Instances are refreshed before the loop, ahead of any payload reading a workstation's
        ' active instances.
        instances.Refresh(uf)
        Debug.Print("Saving workstation status")

        ' For each workstation, update the status

        Dim count As Integer = 0
        ' The opening signal uses Always2 and the Update prefix. The per-workstation signals below
        ' use AfterElapsedTime and the Use prefix.
        Parameters.UpdateSignal(InvokerSignalFile.EAutoProcessSignalStatusId.Processing,
                                     "Updating workstation status",
                                     InvokerSignalFile.EUpdateMode.Always2,
                                     InvokerSignalFile.EPrefixTypeId.Update)

        For Each w As Workstation In workstations
            count += 1
            Debug.Print(count & "." & vbTab & w.Name & ", active program instance count = " & w.ActiveInstances.Count)
            ' The progress text is the position and the total, for example "3 of 12" for the third
            ' of twelve workstations.
            Parameters.UpdateSignal(InvokerSignalFile.EAutoProcessSignalStatusId.Processing,
                                         String.Format("{0} of {1}",
                                                       count,
                                                       workstations.Count),
                                         InvokerSignalFile.EUpdateMode.AfterElapsedTime,
                                         InvokerSignalFile.EPrefixTypeId.Use)
            If Not SaveInstances(w, updateTime) Then
                success = False
                Exit For
            End If
        Next
        Return success
    End Function

    ''' <summary>
    ''' Saves the program states of one workstation (table StatusWorkstation): its row is updated,
    ''' or inserted when there is none.
    ''' </summary>
    Public Function SaveInstances(w As Workstation, updateTime As DateTime) As Boolean
        ' Nothing here means the query text could not be built, so False is returned without
        ' calling SaveRow.
        Dim queries As String() = SaveInstancesQueries(w, updateTime)
        If queries Is Nothing Then Return False
        ' The array order (exists, insert, update) must match the parameter order of SaveRow.
        Return StatusPayload.SaveRow(queries(0), queries(1), queries(2))
    End Function

    ''' <summary>
    ''' The exists, insert and update queries for one workstation; Nothing when they cannot be made.
    ''' </summary>
    Friend Function SaveInstancesQueries(w As Workstation, updateTime As DateTime) As String()
        Dim queryExists As String = ""
        Dim queryInsert As String = ""
        Dim queryUpdate As String = ""
        ' The three strings start empty and are filled through ByRef by the builder.
        If Not SaveInstancesMakeQueryStrings(CreatePayload(w, updateTime), queryExists, queryInsert, queryUpdate) Then Return Nothing
        Return New String() {queryExists, queryInsert, queryUpdate}
    End Function

    Private Function CreatePayload(w As Workstation, updateTime As DateTime) As WorkstationStatusPayload
        Return WorkstationStatusPayload.Create(w, updateTime)
    End Function
    ''' <summary>
    ''' One pass over the column enum builds the column list, the value list and the SET list
    ''' together, so INSERT columns and values stay in the same order. The result is True only when
    ''' all three statements are non-empty.
    ''' </summary>
    Private Function SaveInstancesMakeQueryStrings(payload As WorkstationStatusPayload, ByRef queryExists As String, ByRef queryInsert As String, ByRef queryUpdate As String) As Boolean
        Dim comma As Boolean = False
        Dim colNames As New Text.StringBuilder()
        Dim values As New Text.StringBuilder()
        Dim update As New Text.StringBuilder()

        ' Enum order (WorkstationId, Workstation, Program, Payload, LastUpdated) sets the column
        ' order. A new enum member needs a Case below, or its value stays an empty string in both
        ' INSERT and UPDATE.
        For Each columnId As EStatusWorkstationColumnId In [Enum].GetValues(GetType(EStatusWorkstationColumnId))
            Dim colName As String = SQLDelimit(columnId.ToString)
            Dim value As String = ""
            Select Case columnId
                Case EStatusWorkstationColumnId.LastUpdated
                    value = SQLDateTime(payload.UpdateTime)
                Case EStatusWorkstationColumnId.Workstation
                    value = SQLQuote(payload.Workstation.Name)
                Case EStatusWorkstationColumnId.WorkstationId
                    ' The numeric id goes in unquoted. Text columns pass through SQLQuote.
                    value = payload.Workstation.Id.ToString
                Case EStatusWorkstationColumnId.Payload
                    ' The whole payload is stored as text through its ToString.
                    value = SQLQuote(payload.ToString)
                Case EStatusWorkstationColumnId.Program
                    value = SQLQuote(payload.ProgramName)
            End Select
            ' A separator goes before every element but the first, so two columns yield "A, B".
            If comma = True Then
                colNames.Append(", ")
                values.Append(", ")
                update.Append(", ")
            Else
                comma = True
            End If
            colNames.Append(colName)
            values.Append(value)
            update.AppendFormat("{0}={1}", colName, value)
        Next

        Dim table As String = SQLDelimit("StatusWorkstation")
        ' Rows are matched on workstation id and program name, so each workstation and program
        ' pair has one row. With id 7, the criteria compares WorkstationId to 7 and Program to the
        ' quoted program name.
        Dim criteria As String = String.Format("WHERE {0} = {1} AND {2} = {3}",
                                               SQLDelimit(EStatusWorkstationColumnId.WorkstationId.ToString),
                                               payload.Workstation.Id,
                                               SQLDelimit(EStatusWorkstationColumnId.Program.ToString),
                                               SQLQuote(payload.ProgramName))
        queryExists = String.Format("SELECT * FROM {0} {1}",
                                     table,
                                     criteria)
        queryInsert = String.Format("INSERT INTO {0} ({1}) VALUES ({2})",
                                     table,
                                     colNames.ToString,
                                     values.ToString)
        ' UPDATE rewrites all five columns, including the two key columns, which get the same
        ' values back.
        queryUpdate = String.Format("UPDATE {0} SET {1} {2}",
                                     table,
                                     update.ToString,
                                     criteria)
        Debug.Print("Query Exists: " & queryExists)
        Debug.Print("Query Insert: " & queryInsert)
        Debug.Print("Query Update: " & queryUpdate)
        Return ((queryExists.Length > 0) And (queryInsert.Length > 0) And (queryUpdate.Length > 0))
    End Function

    ''' <summary>
    ''' Builds the payload for one workstation. ProgramName is the same fixed value for all of them.
    ''' </summary>
    Private Class WorkstationStatusPayload
        Inherits StatusPayload
        Private Sub New(w As Workstation, updateTime As DateTime)
            MyBase.New(updateTime)
            Me.Workstation = w
        End Sub
        Public Overloads Shared Function Create(w As Workstation, updateTime As DateTime) As WorkstationStatusPayload
            Return New WorkstationStatusPayload(w, updateTime)
        End Function

        Private _Workstation As Workstation = Nothing
        Public Property Workstation As Workstation
            Get
                Return _Workstation
            End Get
            Private Set(value As Workstation)
                _Workstation = value
            End Set
        End Property

        ''' <summary>
        ''' Declaration order sets the entry order, and the enum names become the entry keys.
        ''' </summary>
        Private Enum PayloadFieldId
            Workstation
            Runtime
            CommEngine
            CommHelper
            NCEditor
            Maintenance
            MDI
        End Enum
        ''' <summary>
        ''' Member names are lowercase, so ToString yields the stored text "running" or "stopped".
        ''' </summary>
        Private Enum ProgramStateId
            running
            stopped
        End Enum

        Private Const StandardProgramName As String = "workstations"

        ''' <summary>
        ''' Every field is handled by a Case, so the ignore branch is not reached with the current
        ''' members. A workstation whose only active instance is an MDI gives MDI "running" and the
        ''' other five programs "stopped".
        ''' </summary>
        Friend Overrides Sub GeneratePayloadEntries()
            For Each fieldId As PayloadFieldId In [Enum].GetValues(GetType(PayloadFieldId))
                Dim key As String = fieldId.ToString
                Dim value As String = ""
                Dim ignore As Boolean = False
                Select Case fieldId
                    Case PayloadFieldId.Runtime, PayloadFieldId.CommEngine, PayloadFieldId.CommHelper, PayloadFieldId.MDI, PayloadFieldId.Maintenance, PayloadFieldId.NCEditor
                        value = Quote(GetRunningState(fieldId).ToString)
                    Case PayloadFieldId.Workstation
                        value = Quote(Me.Workstation.Name)
                    Case Else
                        ignore = True
                End Select
                If Not ignore Then AddEntry(key, value)
            Next
        End Sub

        ''' <summary>
        ''' The state is running when a matching active instance exists. The found instance itself
        ''' is not used.
        ''' </summary>
        Private Function GetRunningState(fieldId As PayloadFieldId) As ProgramStateId
            Dim pi As ProgramInstance = Nothing
            If (TryGetProgramInstance(fieldId, pi)) Then
                Return ProgramStateId.running
            End If
            Return ProgramStateId.stopped
        End Function
        ''' <summary>
        ''' Maintenance maps to AutoImport and Runtime maps to UserRuntime. Only Workstation reaches
        ''' Case Else, and GeneratePayloadEntries never passes it here.
        ''' </summary>
        Private Function FieldIdToProcessId(fieldId As PayloadFieldId) As ProgramInstance.ProcessId
            Select Case fieldId
                Case PayloadFieldId.CommEngine
                    Return ProgramInstance.ProcessId.CommEngine
                Case PayloadFieldId.CommHelper
                    Return ProgramInstance.ProcessId.CommHelper
                Case PayloadFieldId.NCEditor
                    Return ProgramInstance.ProcessId.NcEditor
                Case PayloadFieldId.MDI
                    Return ProgramInstance.ProcessId.MDI
                Case PayloadFieldId.Maintenance
                    Return ProgramInstance.ProcessId.AutoImport
                Case PayloadFieldId.Runtime
                    Return ProgramInstance.ProcessId.UserRuntime
                Case Else
                    Return ProgramInstance.ProcessId.X_Monitor
            End Select
        End Function
        ''' <summary>
        ''' Returns the first active instance whose process type matches. The inner Select accepts
        ''' only the six program ids, so an X_Monitor match never returns True. When nothing
        ''' matches, pi keeps its incoming value.
        ''' </summary>
        Private Function TryGetProgramInstance(fieldId As PayloadFieldId, ByRef pi As ProgramInstance) As Boolean
            Dim procId As ProgramInstance.ProcessId = FieldIdToProcessId(fieldId)
            For Each p As ProgramInstance In Me.Workstation.ActiveInstances
                If p.ProcessType = procId Then
                    Select Case procId
                        Case ProgramInstance.ProcessId.MDI, ProgramInstance.ProcessId.AutoImport, ProgramInstance.ProcessId.CommEngine, ProgramInstance.ProcessId.CommHelper, ProgramInstance.ProcessId.NcEditor, ProgramInstance.ProcessId.UserRuntime
                            pi = p
                            Return True
                    End Select
                End If
            Next
            Return False
        End Function
        Public Overrides ReadOnly Property ProgramName As String
            Get
                Return StandardProgramName
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Member names are used as SQL column names through ToString, so renaming a member changes the
    ''' column the queries address.
    ''' </summary>
    Private Enum EStatusWorkstationColumnId
        WorkstationId
        Workstation
        Program
        Payload
        LastUpdated
    End Enum
End Class
