' Loads machine tool records from a database table through OLE DB into both the inherited list and
' a key-indexed dictionary, and answers lookups by key, id, reference or selection from that
' cache. The cache fills lazily: ItemByKey, ItemById and GetAll call Refresh on first use, and
' Refresh sets IsInitialized only after all rows are read. Refresh and GetMachineTool share the
' same column list and row-parsing rules, both driven by the EFieldId enum. GetMachineTool reads a
' single row on a caller-supplied connection and leaves the cache untouched. MachineToolsBase is a
' plain list of MachineToolBase that the class inherits.
Imports System.Data.OleDb

Public Class MachineTools : Inherits MachineToolsBase

    ''' <summary>
    ''' Both generated queries select from this table, exposed through TableName.
    ''' </summary>
    Private Const m_cnctscTable As String = "Connections"

    ''' <summary>
    ''' Indexed by each tool's Key; Refresh keeps it holding the same items as the inherited list by
    ''' clearing and adding to both together.
    ''' </summary>
    Private m_Dictionary As Generic.Dictionary(Of String, MachineTool)

    ''' <summary>
    ''' False until a Refresh runs to its end; a Refresh that throws leaves it False, so the next
    ''' lookup retries the load.
    ''' </summary>
    Private IsInitialized As Boolean

    Public Sub New()

        m_Dictionary = New Generic.Dictionary(Of String, MachineTool)

        IsInitialized = False

    End Sub

    ''' <summary>
    ''' Returns the cached tool for strKey or Nothing. Any exception is swallowed and also yields
    ''' Nothing, including one from a failed Refresh or the ArgumentNullException TryGetValue raises
    ''' for a Nothing key.
    ''' </summary>
    Public Function ItemByKey(ByVal strKey As String) As MachineTool

        Try
            If IsInitialized = False Then Refresh()
            Dim mt As MachineTool = Nothing

            If m_Dictionary.TryGetValue(strKey, mt) = True Then
                Return mt
            End If

            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Goes through ItemByKey with the reference's Key, so the result is the cached instance rather
    ''' than mtb itself; a Nothing argument returns Nothing without loading the cache.
    ''' </summary>
    Public Function ItemByReference(ByVal mtb As MachineToolBase) As MachineTool
        If mtb Is Nothing = False Then
            Return ItemByKey(mtb.Key)
        Else
            Return Nothing
        End If

    End Function

    Public Function ItemById(ByVal intId As Integer) As MachineTool

        Try
            If IsInitialized = False Then Refresh()

            Dim mt As MachineTool = Nothing

            ' The id becomes a dictionary key through MachineToolBase.IdToKey, so this finds a
            ' tool only when that conversion matches the Key the created tool carries.
            Dim strKey As String = MachineToolBase.IdToKey(intId)

            If m_Dictionary.TryGetValue(strKey, mt) = True Then
                Return mt
            End If

            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Keeps the order of machineSelection and drops entries whose key is not cached; a Nothing
    ''' list throws, as there is no guard.
    ''' </summary>
    Public Function GetSelection( _
        ByVal machineSelection As Generic.List(Of ChartFilter.MachineSelectionEntry) _
        ) As Generic.List(Of MachineTool)

        Dim list As New Generic.List(Of MachineTool)

        For Each mse In machineSelection

            Dim mt As MachineTool = ItemByKey(mse.Key)

            If mt Is Nothing = False Then
                list.Add(mt)
            End If

        Next

        Return list

    End Function

    Public Function GetAll() As Generic.List(Of MachineTool)

        ' Unlike the lookups there is no Try here, so a failing Refresh propagates to the caller.
        If IsInitialized = False Then Refresh()

        ' Each ToList builds a new list, so the caller gets a separate, modifiable copy; changing
        ' it does not alter the cache.
        Return m_Dictionary.Values.ToList.AsReadOnly.ToList

    End Function

    ''' <summary>
    ''' Member names double as column names in the SELECT and are parsed back from reader column
    ''' names. Their order matters: the range ID through RRCMdiWarnsOnManualProductionEvent marks a
    ''' recognized column, MachineCost onward may be null, while ID, Name and CCLMode may not.
    ''' Reordering or inserting members changes which columns are optional.
    ''' </summary>
    Private Enum EFieldId

        ID
        Name
        CCLMode

        MachineCost
        LaborCost
        Overhead
        MarkupPercent

        RRCMdiWarnsOnManualProductionEvent

    End Enum

    Private Function GetRefreshSelectCommand() As String

        Dim strFields As String = ""

        ' Enum order sets column order; the length check puts a comma before every name but the
        ' first, giving "SELECT ID, Name, ..., RRCMdiWarnsOnManualProductionEvent FROM
        ' Connections" with each name passed through SQLDelimit.
        For Each enmField As EFieldId In [Enum].GetValues(GetType(EFieldId))
            If Len(strFields) > 0 Then strFields &= ", "
            strFields &= Sfm800DbStructure.Common.SQLDelimit(enmField.ToString)
        Next

        Return "SELECT " & strFields & " FROM " & Sfm800DbStructure.Common.SQLDelimit(TableName)

    End Function

    Private Function GetMachineToolCommand(ByVal machineToolId As Integer) As String

        ' The integer is concatenated directly, so machineToolId 42 yields the refresh SELECT
        ' followed by " WHERE ", the delimited ID and " = 42".
        Return GetRefreshSelectCommand() & _
            " WHERE " & _
            Sfm800DbStructure.Common.SQLDelimit(EFieldId.ID.ToString) & _
            " = " & _
            machineToolId

    End Function

    ''' <summary>
    ''' Rebuilds the whole cache from the primary database configured in DbConfig; callers may also
    ''' invoke it directly to reload.
    ''' </summary>
    Public Sub Refresh()

        Dim dtStarted As DateTime = Now()

        ' Clear empties the inherited list and the next line the dictionary, so a reload leaves no
        ' stale entry in either.
        Clear()
        m_Dictionary.Clear()

        Using dbConnection As New OleDbConnection(Sfm800DbStructure.Common.DbConfig.ConnectionString(Sfm800DbStructure.DbConfiguration.EDbType.Primary))

            dbConnection.Open()

            Dim command As String = GetRefreshSelectCommand()

            Debug.Print(command)

            Using dbCommand As OleDbCommand = dbConnection.CreateCommand

                dbCommand.CommandText = command

                Using dr As OleDbDataReader = dbCommand.ExecuteReader

                    Do While dr.Read

                        Dim fInclude As Boolean = True
                        Dim intId As Integer = 0
                        Dim strName As String = ""
                        Dim fCCLMode As Boolean = False
                        ' Assigning Nothing gives the type's default, so a null optional column
                        ' leaves 0 for the decimals and the integer and False for the flag.
                        Dim dblMachineCost As Decimal = Nothing
                        Dim dblLaborCost As Decimal = Nothing
                        Dim dblOverhead As Decimal = Nothing

                        Dim nMarkupPercent As Integer = Nothing
                        Dim fRRCMdiWarnsOnManualProductionEvent As Boolean = Nothing

                        For iField As Integer = 0 To dr.FieldCount - 1

                            Dim fIsNull As Boolean = dr.IsDBNull(iField)
                            Dim strFieldName As String = dr.GetName(iField)

                            Try

                                ' Parsing ignores case; a column name with no matching member
                                ' throws here and the empty Catch skips that column. The same
                                ' Catch also hides a failing GetInt32, GetString and the like,
                                ' leaving that variable at its default.
                                Dim enmField As EFieldId = CType([Enum].Parse(GetType(EFieldId), strFieldName, True), EFieldId)

                                Select Case enmField

                                    Case EFieldId.ID To EFieldId.RRCMdiWarnsOnManualProductionEvent

                                        If fIsNull = True Then
                                            Select Case enmField
                                                ' A null in MachineCost through
                                                ' RRCMdiWarnsOnManualProductionEvent is allowed; a
                                                ' null ID, Name or CCLMode marks the row excluded,
                                                ' and Exit For stops reading its remaining columns.
                                                Case EFieldId.MachineCost To EFieldId.RRCMdiWarnsOnManualProductionEvent
                                                    fInclude = True
                                                Case Else
                                                    fInclude = False
                                                    Exit For
                                            End Select
                                        Else
                                            Select Case enmField
                                                Case EFieldId.ID
                                                    intId = dr.GetInt32(iField)
                                                Case EFieldId.Name
                                                    strName = dr.GetString(iField)
                                                Case EFieldId.CCLMode
                                                    fCCLMode = dr.GetBoolean(iField)
                                                Case EFieldId.MachineCost
                                                    dblMachineCost = dr.GetDecimal(iField)
                                                Case EFieldId.LaborCost
                                                    dblLaborCost = dr.GetDecimal(iField)
                                                Case EFieldId.Overhead
                                                    dblOverhead = dr.GetDecimal(iField)
                                                Case EFieldId.MarkupPercent
                                                    nMarkupPercent = dr.GetInt32(iField)
                                                Case EFieldId.RRCMdiWarnsOnManualProductionEvent
                                                    fRRCMdiWarnsOnManualProductionEvent = dr.GetBoolean(iField)
                                            End Select
                                        End If

                                End Select

                            Catch ex As Exception

                            End Try

                        Next

                        If fInclude = True Then

                            Dim mtBase As MachineTool = MachineTool.Create( _
                                intId, _
                                strName, _
                                fCCLMode, _
                                dblMachineCost, _
                                dblLaborCost, _
                                dblOverhead, _
                                nMarkupPercent, _
                                fRRCMdiWarnsOnManualProductionEvent)

                            ' Debug.Print calls are compiled only into debug builds.
                            Debug.Print("Adding machine {0}, id = {1}, name = {2}", mtBase.Key, mtBase.Id, mtBase.Name)
                            Add(mtBase)
                            ' Dictionary.Add throws ArgumentException on a duplicate Key; by then
                            ' the tool is already in the inherited list, and the exception leaves
                            ' Refresh with IsInitialized still False.
                            m_Dictionary.Add(mtBase.Key, mtBase)
                            Debug.Print("Added machine {0}, id = {1}, name = {2}", mtBase.Key, mtBase.Id, mtBase.Name)

                        End If

                    Loop

                End Using

            End Using

        End Using

        Dim dtEnded As DateTime = Now()
        Debug.Print("Tools Common: Machine tools Refresh took " & dtEnded.Subtract(dtStarted).ToString)

        Debug.Print("Tools Common: Machine tools Refresh done")

        ' Set only here, so lookups treat a partly loaded cache as not yet initialized.
        IsInitialized = True

    End Sub

    Public ReadOnly Property TableName As String
        Get
            Return m_cnctscTable
        End Get
    End Property

    ''' <summary>
    ''' Reads one tool straight from the database at primaryConnectionString, bypassing both the
    ''' cache and DbConfig, with the same null and parsing rules as Refresh. It returns the first
    ''' row that passes the required-field check, or Nothing when none does.
    ''' </summary>
    Public Function GetMachineTool( _
        ByVal primaryConnectionString As String, _
        ByVal machineToolId As Integer _
        ) As MachineTool

        Using dbConnection As New OleDbConnection(primaryConnectionString)

            dbConnection.Open()

            Dim command As String = GetMachineToolCommand(machineToolId)

            Debug.Print(command)

            Using dbCommand As OleDbCommand = dbConnection.CreateCommand

            dbCommand.CommandText = command

            Using dr As OleDbDataReader = dbCommand.ExecuteReader

                Do While dr.Read

                    Dim fInclude As Boolean = True
                    Dim intId As Integer = 0
                    Dim strName As String = ""
                    Dim fCCLMode As Boolean = False
                    Dim dblMachineCost As Decimal = Nothing
                    Dim dblLaborCost As Decimal = Nothing
                    Dim dblOverhead As Decimal = Nothing

                    Dim nMarkupPercent As Integer = Nothing
                    Dim fRRCMdiWarnsOnManualProductionEvent As Boolean = Nothing

                    For iField As Integer = 0 To dr.FieldCount - 1

                        Dim fIsNull As Boolean = dr.IsDBNull(iField)
                        Dim strFieldName As String = dr.GetName(iField)

                        Try

                            Dim enmField As EFieldId = CType([Enum].Parse(GetType(EFieldId), strFieldName, True), EFieldId)

                            Select Case enmField

                                Case EFieldId.ID To EFieldId.RRCMdiWarnsOnManualProductionEvent

                                    If fIsNull = True Then
                                        Select Case enmField
                                            Case EFieldId.MachineCost To EFieldId.RRCMdiWarnsOnManualProductionEvent
                                                fInclude = True
                                            Case Else
                                                fInclude = False
                                                Exit For
                                        End Select
                                    Else
                                        Select Case enmField
                                            Case EFieldId.ID
                                                intId = dr.GetInt32(iField)
                                            Case EFieldId.Name
                                                strName = dr.GetString(iField)
                                            Case EFieldId.CCLMode
                                                fCCLMode = dr.GetBoolean(iField)
                                            Case EFieldId.MachineCost
                                                dblMachineCost = dr.GetDecimal(iField)
                                            Case EFieldId.LaborCost
                                                dblLaborCost = dr.GetDecimal(iField)
                                            Case EFieldId.Overhead
                                                dblOverhead = dr.GetDecimal(iField)
                                            Case EFieldId.MarkupPercent
                                                nMarkupPercent = dr.GetInt32(iField)
                                            Case EFieldId.RRCMdiWarnsOnManualProductionEvent
                                                fRRCMdiWarnsOnManualProductionEvent = dr.GetBoolean(iField)
                                        End Select
                                    End If

                            End Select

                        Catch ex As Exception

                        End Try

                    Next

                    If fInclude = True Then
                        Dim mt As MachineTool = MachineTool.Create( _
                            intId, _
                            strName, _
                            fCCLMode, _
                            dblMachineCost, _
                            dblLaborCost, _
                            dblOverhead, _
                            nMarkupPercent, _
                            fRRCMdiWarnsOnManualProductionEvent)
                        Debug.Print("Fetched machine {0}, id = {1}, name = {2}", mt.Key, mt.Id, mt.Name)
                        ' Returning from inside the Using blocks still disposes the reader,
                        ' command and connection.
                        Return mt
                    End If

                Loop

            End Using

            End Using

        End Using

        Return Nothing

    End Function


End Class
Public Class MachineToolsBase : Inherits Generic.List(Of MachineToolBase)
End Class
