' Loads workstation ids and names from the Workstation table over OleDb and caches them in two
' dictionaries: all workstations keyed by Key, and registered ones keyed by RegistrationKey.
' Loading is lazy and happens once. After that, reads return the cache until Clear resets it.
' UpdateInstances passes one program-instance collection to every workstation and reports progress
' signals.
Imports System.Collections.ObjectModel
Imports Sfm800DbStructure
Imports Sfm800DbStructure.Common

Public Class Workstations
    Public Const TableName As String = "Workstation"

    ''' <summary>
    ''' The member names double as column names, both in the SELECT list and when matching reader
    ''' fields by name.
    ''' </summary>
    Private Enum EFieldId
        Id = 0
        Name = 1
    End Enum

    Public Sub New()
    End Sub

    ' AllWorkstations includes all workstations (registered or
    '  not). RegisteredWorkstations includes only workstation
    '  which have a registration in the registration file

    Private AllWorkstations As New Dictionary(Of String, Workstation)
    Private RegisteredWorkstations As New Dictionary(Of String, Workstation)

    ''' <summary>
    ''' Refresh runs on every call, but it returns at once after the first load. The list is a new
    ''' read-only snapshot of the dictionary values.
    ''' </summary>
    Public Function AllItems() As ReadOnlyCollection(Of Workstation)
        Refresh()
        Return AllWorkstations.Values.ToList.AsReadOnly
    End Function
    Public Function RegisteredItems() As ReadOnlyCollection(Of Workstation)
        Refresh()
        Return RegisteredWorkstations.Values.ToList.AsReadOnly
    End Function

    ''' <summary>
    ''' Dictionary.Add throws ArgumentException on a duplicate Key or RegistrationKey, and a
    ''' duplicate aborts the whole Refresh.
    ''' </summary>
    Private Sub Add(workstation As Workstation)
        If workstation Is Nothing Then
            Throw New ArgumentNullException("workstation")
        End If

        Debug.Print("Adding workstation {0}, id = {1}, name = {2}", workstation.Key, workstation.Id, workstation.Name)
        AllWorkstations.Add(workstation.Key, workstation)
        Debug.Print("Added workstation {0}, id = {1}, name = {2}", workstation.Key, workstation.Id, workstation.Name)
        If workstation.IsRegistered Then
            RegisteredWorkstations.Add(workstation.RegistrationKey, workstation)
        End If
    End Sub
    ''' <summary>
    ''' Resetting the flag makes the next AllItems, RegisteredItems or Refresh call reload from the
    ''' database.
    ''' </summary>
    Public Sub Clear()
        AllWorkstations.Clear()
        RegisteredWorkstations.Clear()
        IsInitialized = False
    End Sub

    Public Sub Refresh()
        If IsInitialized Then Exit Sub

        ' Emptying both dictionaries first keeps Add from hitting keys that are already loaded.
        Clear()

        Using conn As New OleDb.OleDbConnection(Common.DbConfig.ConnectionString)
            conn.Open()

            Dim query As String = GetRefreshSelectCommand()
            Debug.Print(query)
            Dim cmd As OleDb.OleDbCommand = conn.CreateCommand()
            cmd.CommandText = query

            Using rdr As OleDb.OleDbDataReader = cmd.ExecuteReader()

                ' A row is kept only when both Id and Name are non-null. Otherwise the row is
                ' skipped.
                While rdr.Read()

                    Dim ok As Boolean = True
                    Dim id As Integer = 0
                    Dim name As String = ""
                    For i As Integer = 0 To rdr.FieldCount - 1
                        Dim isNull As Boolean = rdr.IsDBNull(i)
                        Dim fieldName As String = rdr.GetName(i)

                        Try
                            ' field names are assumed to be valid EFieldId strings

                            Dim fieldId As EFieldId = CType([Enum].Parse(GetType(EFieldId), fieldName, True), EFieldId)

                            Select Case fieldId
                                Case EFieldId.Id
                                    If isNull Then
                                        ok = False
                                    Else
                                        ' GetInt32 throws when the column is not a 32-bit integer.
                                        ' The Catch swallows that, leaving ok True and id 0.
                                        id = rdr.GetInt32(i)
                                    End If
                                Case EFieldId.Name
                                    If isNull Then
                                        ok = False
                                    Else
                                        name = rdr.GetString(i)
                                    End If
                            End Select
                        Catch ex As Exception

                            ' ignore fields that are not recognized/valid

                        End Try
                    Next
                    If ok Then
                        Dim workstation As Workstation = Workstation.Create(id, name)
                        ' Registration is updated before Add, because Add reads IsRegistered and
                        ' RegistrationKey.
                        workstation.UpdateRegistration(conn.ConnectionString)
                        Add(workstation)
                    End If
                End While
            End Using
        End Using
        ' The flag is set only after every row is read. If an exception occurs, it stays False
        ' from Clear, and the next call retries the load.
        IsInitialized = True
    End Sub
    ''' <summary>
    ''' Builds "SELECT Id, Name FROM Workstation", with each name passed through SQLDelimit and the
    ''' columns in enum order.
    ''' </summary>
    Private Function GetRefreshSelectCommand() As String
        Dim columnList As String = ""
        For Each cell As EFieldId In [Enum].GetValues(GetType(EFieldId))
            If Len(columnList) > 0 Then columnList &= ", "
            columnList &= SQLDelimit(cell.ToString)
        Next
        Return "SELECT " & columnList & " FROM " & SQLDelimit(TableName)
    End Function

    ''' <summary>
    ''' Every workstation receives the same full collection. The total comes from AllItems, which
    ''' loads the workstations if they are not yet initialized.
    ''' </summary>
    Public Sub UpdateInstances(items As ReadOnlyCollection(Of ProgramInstance))
        Dim count As Integer = 0
        Dim total As Integer = Me.AllItems.Count
        Parameters.UpdateSignal(InvokerSignalFile.EAutoProcessSignalStatusId.Processing,
                                         String.Format("Updating workstation instances"),
                                         InvokerSignalFile.EUpdateMode.Always2,
                                         InvokerSignalFile.EPrefixTypeId.Use)

        For Each w As Workstation In Me.AllItems
            count += 1
            Parameters.UpdateSignal(InvokerSignalFile.EAutoProcessSignalStatusId.Processing,
                                         String.Format("{0} of {1}",
                                                       count,
                                                       total),
                                         InvokerSignalFile.EUpdateMode.AfterElapsedTime,
                                         InvokerSignalFile.EPrefixTypeId.Use)
            w.UpdateInstances(items)
        Next
    End Sub

    Private IsInitialized As Boolean = False
End Class
