' Holds one machine tool's settings for parsing remote request commands, laying out lists and
' writing machine event data, keyed by the machine tool's id. Instances come only from Create.
' Refresh first resets every setting to its built-in default through RestoreDefaultValues. It then
' applies each non-null value from the RemoteRequestCommandCommon table row whose ConnectionId
' equals the machine tool's id, matching columns to settings by comparing captions with ColumnEnum
' names. Nearly all setters are private, so values change only through those two methods;
' ArgumentSeparator and ListDateFormat can also be set by callers. ReplaceArgumentSeparators uses
' a shared, lazily built list of candidate characters to take the event argument separator out of
' text.
Imports System.Data.OleDb
Imports System.Collections.ObjectModel

''' <summary>
''' Each instance is bound to one MachineTool for its whole life. The table name, the column names
''' and the numeric range limits are fixed for the class.
''' </summary>
Public Class RemoteRequestCommandCommon
    ''' <summary>
    ''' The table Refresh reads. It is exposed through TableName and written into the SELECT text.
    ''' </summary>
    Private Const _tableName As String = "RemoteRequestCommandCommon"

    Private _machineTool As MachineTool = Nothing
    ''' <summary>
    ''' Copied from MachineTool.Id by RestoreDefaultValues. Refresh filters on the column of this
    ''' name but never assigns this field from the row.
    ''' </summary>
    Private _connectionId As Integer = 0


    ''' <summary>
    ''' Command delimiters for templates. Refresh swaps an empty or blank stored value for the
    ''' default, so the load never leaves these three empty.
    ''' </summary>
    Private Const _openMarkDefault As String = "("
    Private _openMark As String = _openMarkDefault
    Private Const _argumentSeparatorDefault As String = ","
    Private _argumentSeparator As String = _argumentSeparatorDefault
    Private _closeMarkDefault As String = ")"
    Private _closeMark As String = _closeMarkDefault

    ''' <summary>
    ''' Each numeric list setting has a default plus a Min and Max. The private setters clamp any
    ''' value into that range, and every default lies inside its range: 100 in 10..1000, 80 in
    ''' 80..225, 20 in 20..50.
    ''' </summary>
    Private Const _listPageSizeDefault As Integer = 100
    Private Const _listPageSizeMin As Integer = 10
    Private Const _listPageSizeMax As Integer = 1000
    Private _listPageSize As Integer = _listPageSizeDefault
    Private Const _listLineWidthDefault As Integer = 80
    Private Const _listLineWidthMin As Integer = 80
    Private Const _listLineWidthMax As Integer = 225
    Private _listLineWidth As Integer = _listLineWidthDefault
    ''' <summary>
    ''' Boolean list flags are read straight from the row with CType, with no numeric check like the
    ''' integer settings get.
    ''' </summary>
    Private Const _listRepeatHeaderEnabledDefault As Boolean = True
    Private _listRepeatHeaderEnabled As Boolean = _listRepeatHeaderEnabledDefault
    Private Const _listRepeatHeaderIntervalDefault As Integer = 20
    Private Const _listRepeatHeaderIntervalMin As Integer = 20
    Private Const _listRepeatHeaderIntervalMax As Integer = 50
    Private _listRepeatHeaderInterval As Integer = _listRepeatHeaderIntervalDefault
    Private Const _listIncludeSequenceNumbersDefault As Boolean = False
    Private _listIncludeSequenceNumbers As Boolean = _listIncludeSequenceNumbersDefault
    ''' <summary>
    ''' Loaded without trimming and without an empty check, so a blank stored value is kept as it
    ''' is.
    ''' </summary>
    Private Const _listSelectionIndicatorDefault As String = "/"
    Private _listSelectionIndicator As String = _listSelectionIndicatorDefault
    Private Const _listFilterStyleDefault As ListFilterStyleEnum = ListFilterStyleEnum.WildCardCharacter
    Private _listFilterStyle As ListFilterStyleEnum = _listFilterStyleDefault

    ''' <summary>
    ''' Holds enum ids for function characters, not the characters themselves. The escape id and the
    ''' template-disabled id both default to Slash.
    ''' </summary>
    Private Const _filterWildCardIdDefault As FunctionCharacterIdEnum = FunctionCharacterIdEnum.Asterisk
    Private _filterWildCardId As FunctionCharacterIdEnum = _filterWildCardIdDefault
    Private Const _filterEscapeIdDefault As FunctionCharacterIdEnum = FunctionCharacterIdEnum.Slash
    Private _filterEscapeId As FunctionCharacterIdEnum = _filterEscapeIdDefault
    Private Const _templateDisabledIdDefault As FunctionCharacterIdEnum = FunctionCharacterIdEnum.Slash
    Private _templateDisabledId As FunctionCharacterIdEnum = _templateDisabledIdDefault
    Private Const _listDateFormatDefault As ListDateFormatEnum = ListDateFormatEnum.MonthDayYear
    Private _listDateFormat As ListDateFormatEnum = _listDateFormatDefault
    ''' <summary>
    ''' The default sender id is 0. Refresh looks up a user only when the stored column holds a
    ''' number.
    ''' </summary>
    Private Const _defaultSenderIdDefault As Integer = 0
    Private _defaultSenderId As Integer = _defaultSenderIdDefault
    ''' <summary>
    ''' Resolved from DefaultSenderId through the global user list during Refresh. It stays Nothing
    ''' when the column is null or not numeric, or when the lookup throws.
    ''' </summary>
    Private _defaultSender As User = Nothing
    ''' <summary>
    ''' The default keeps received commands in their source. The value is loaded as an integer cast
    ''' to CommandHandlingEnum.
    ''' </summary>
    Private Const _commandHandlingDefault As CommandHandlingEnum = CommandHandlingEnum.KeepCommandInSource
    Private _commandHandling As CommandHandlingEnum = _commandHandlingDefault

    ''' <summary>
    ''' The alternate marks default to empty and are loaded untrimmed with no fallback, so an empty
    ''' value is a normal stored state.
    ''' </summary>
    Private Const _openMarkAlternateDefault As String = ""
    Private _openMarkAlternate As String = _openMarkAlternateDefault
    Private Const _closeMarkAlternateDefault As String = ""
    Private _closeMarkAlternate As String = _closeMarkAlternateDefault
    Private Const _openMarkRuleDefault As OpenMarkRuleEnum = OpenMarkRuleEnum.IsRequired
    Private _openMarkRule As OpenMarkRuleEnum = _openMarkRuleDefault
    Private Const _machineEventSaveModeDefault As MachineEventSaveModeEnum = MachineEventSaveModeEnum.Enable
    Private _machineEventSaveMode As MachineEventSaveModeEnum = _machineEventSaveModeDefault
    Private Const _machineEventPostModeDefault As MachineEventPostModeEnum = MachineEventPostModeEnum.Disable
    Private _machineEventPostMode As MachineEventPostModeEnum = _machineEventPostModeDefault
    ''' <summary>
    ''' Empty by default. Refresh trims the stored path but, unlike the marks, keeps an empty
    ''' result.
    ''' </summary>
    Private Const _machineEventPostPathDefault As String = ""
    Private _machineEventPostPath As String = _machineEventPostPathDefault
    ''' <summary>
    ''' Separator for machine event arguments. Refresh never leaves it empty, and
    ''' ReplaceArgumentSeparators reads it on every call.
    ''' </summary>
    Private Const _argumentSeparatorEventDefault As String = "/"
    Private _argumentSeparatorEvent As String = _argumentSeparatorEventDefault
    Private Const _spaceSubstituteEnableDefault As Boolean = True
    Private _spaceSubstituteEnable As Boolean = _spaceSubstituteEnableDefault
    ''' <summary>
    ''' Trimmed on load and replaced by the default when it ends up empty. The identifier substitute
    ''' and the two macro strings below follow the same rule.
    ''' </summary>
    Private Const _spaceSubstituteEventDefault As String = "*"
    Private _spaceSubstituteEvent As String = _spaceSubstituteEventDefault
    Private Const _identifierSubstituteEnableDefault As Boolean = True
    Private _identifierSubstituteEnable As Boolean = _identifierSubstituteEnableDefault
    Private Const _idSubstituteEventDefault As String = "+"
    Private _identifierSubstituteEvent As String = _idSubstituteEventDefault
    Private Const _eventMacrosTimestampModeDefault As EventMacrosTimestampModeEnum = EventMacrosTimestampModeEnum.SupportsTimestampMacros
    Private _eventMacrosTimestampMode As EventMacrosTimestampModeEnum = _eventMacrosTimestampModeDefault
    ''' <summary>
    ''' The macro strings are handled here only as opaque text. Refresh trims them and falls back to
    ''' these defaults when the result is empty.
    ''' </summary>
    Private Const _eventMacrosDateDefault As String = "#3011[80]"
    Private _eventMacrosDate As String = _eventMacrosDateDefault
    Private Const _eventMacrosTimeDefault As String = "#3012[60]"
    Private _eventMacrosTime As String = _eventMacrosTimeDefault
    Private Const _machineEventDisplayRunModeDefault As MachineEventDisplayRunModeEnum = MachineEventDisplayRunModeEnum.Enable
    Private _machineEventDisplayRunMode As MachineEventDisplayRunModeEnum = _machineEventDisplayRunModeDefault

    ''' <summary>
    ''' Both constructors are private so that callers must go through Create, which ensures
    ''' MachineTool is set.
    ''' </summary>
    Private Sub New() 'access must be through Create
        MyBase.New()
    End Sub 'New

    ''' <summary>
    ''' Stores the machine tool only. Every other field keeps its initializer value, and
    ''' ConnectionId stays 0 until RestoreDefaultValues runs.
    ''' </summary>
    Private Sub New(newMachineTool As MachineTool) 'access must be through Create
        MyBase.New()
        MachineTool = newMachineTool
    End Sub 'New

    ''' <summary>
    ''' Returns Nothing instead of throwing when machineTool is Nothing, so callers must check the
    ''' result. A new instance holds only field initializer values until Refresh or
    ''' RestoreDefaultValues is called.
    ''' </summary>
    Public Shared Function Create(machineTool As MachineTool) As RemoteRequestCommandCommon
        Return If(machineTool Is Nothing, Nothing, New RemoteRequestCommandCommon(machineTool))
    End Function 'Create

    ''' <summary>
    ''' Reloads every setting for this machine tool. RestoreDefaultValues must run first: any
    ''' setting whose column is missing, null or non-numeric then ends at its default rather than
    ''' keeping a value from an earlier load.
    ''' </summary>
    Public Sub Refresh()

        'sets the default values
        RestoreDefaultValues()

        'sets specific property values from database, if a row exists
        Using dbConnection As New OleDbConnection(GlobalData.MyRoot.Configuration.DbConfig.ConnectionString(Sfm800DbStructure.DbConfiguration.EDbType.Main))
            Try
                ' The machine id goes in as a positional OleDb parameter matched to the single "?"
                ' placeholder. Only the table and column names are formatted into the text, and
                ' both come from constants and enum names.
                Dim oleDbSelectCmd As String = String.Format("SELECT * FROM {0} WHERE {1} = ? ",
                                                             TableName, ColumnName(ColumnEnum.ConnectionId))
                Using dbDataAdapter As New OleDbDataAdapter(oleDbSelectCmd, dbConnection)
                    ' Bound to MachineTool.Id rather than the ConnectionId property; the two are
                    ' equal once RestoreDefaultValues has run.
                    dbDataAdapter.SelectCommand.Parameters.AddWithValue("?", MachineTool.Id)
                    Using ds As New DataSet()
                        Try
                            ' Fill opens the closed connection itself and closes it again
                            ' afterwards. A failure here, such as a missing table, is caught by
                            ' the inner handler.
                            dbDataAdapter.Fill(ds)
                            Dim dt As DataTable = ds.Tables(0)
                            ' When no row matches, every setting keeps its default. If several
                            ' rows match, they are applied in order and the last row's non-null
                            ' values win.
                            If dt.Rows.Count > 0 Then
                                For Each row As DataRow In dt.Rows
                                    For Each c As DataColumn In dt.Columns
                                        ' Each result column is compared with every ColumnEnum
                                        ' name, ignoring case. Columns whose caption matches no
                                        ' member are ignored, and ConnectionId matches but has no
                                        ' Case, so it is skipped.
                                        For Each ec As ColumnEnum In [Enum].GetValues(GetType(ColumnEnum))
                                            If ec.ToString().Equals(c.Caption, StringComparison.InvariantCultureIgnoreCase) Then
                                                Dim cellValue As Object = row(c)
                                                ' A DBNull cell leaves the value set by
                                                ' RestoreDefaultValues untouched.
                                                If Not IsDBNull(cellValue) Then
                                                    Select Case ec
                                                        Case ColumnEnum.OpenMark
                                                            ' Trimmed, and an empty result falls back to the
                                                            ' default; for example, a stored "  " becomes "(".
                                                            OpenMark = cellValue.ToString().Trim()
                                                            If OpenMark.Length = 0 Then OpenMark = OpenMarkDefault
                                                        Case ColumnEnum.ArgumentSeparator
                                                            ArgumentSeparator = cellValue.ToString().Trim()
                                                            ' The same trim-and-fallback rule applies, so a
                                                            ' blank stored separator becomes ",".
                                                            If ArgumentSeparator.Length = 0 Then ArgumentSeparator = ArgumentSeparatorDefault
                                                        Case ColumnEnum.CloseMark
                                                            CloseMark = cellValue.ToString().Trim()
                                                            If CloseMark.Length = 0 Then CloseMark = CloseMarkDefault
                                                        Case ColumnEnum.ListPageSize
                                                            ' IsNumeric guards the conversion and the clamping
                                                            ' setter then bounds the result. For example, a
                                                            ' stored 5 becomes 10 and 2000 becomes 1000; a
                                                            ' non-numeric value leaves 100.
                                                            If IsNumeric(cellValue) Then ListPageSize = CType(cellValue, Integer)
                                                        Case ColumnEnum.ListLineWidth
                                                            ' Same guard, with the 80..225 clamp in
                                                            ' ListLineWidth's setter; a stored 300 becomes 225.
                                                            If IsNumeric(cellValue) Then ListLineWidth = CType(cellValue, Integer)
                                                        Case ColumnEnum.ListRepeatHeaderEnabled
                                                            ' No guard here: a value CType cannot turn into a
                                                            ' Boolean throws. The inner Catch then shows the
                                                            ' error, and all columns and rows not yet reached
                                                            ' keep their defaults, while those already applied
                                                            ' stay.
                                                            ListRepeatHeaderEnabled = CType(cellValue, Boolean)
                                                        Case ColumnEnum.ListRepeatHeaderInterval
                                                            If IsNumeric(cellValue) Then ListRepeatHeaderInterval = CType(cellValue, Integer)
                                                        Case ColumnEnum.ListIncludeSequenceNumbers
                                                            ListIncludeSequenceNumbers = CType(cellValue, Boolean)
                                                        Case ColumnEnum.ListSelectionIndicator
                                                            ListSelectionIndicator = cellValue.ToString()
                                                        Case ColumnEnum.ListFilterStyle
                                                            ' The integer is cast to the enum without checking
                                                            ' that it names a defined member, so an undefined
                                                            ' number is stored as it is. The same holds for
                                                            ' every enum setting below.
                                                            If IsNumeric(cellValue) Then ListFilterStyle = CType(CType(cellValue, Integer), ListFilterStyleEnum)
                                                        Case ColumnEnum.FilterWildCardId
                                                            If IsNumeric(cellValue) Then FilterWildCardId = CType(CType(cellValue, Integer), FunctionCharacterIdEnum)
                                                        Case ColumnEnum.FilterEscapeId
                                                            If IsNumeric(cellValue) Then FilterEscapeId = CType(CType(cellValue, Integer), FunctionCharacterIdEnum)
                                                        Case ColumnEnum.TemplateDisabled
                                                            ' The TemplateDisabled column feeds the
                                                            ' TemplateDisabledId property; the column name and
                                                            ' the property name differ.
                                                            If IsNumeric(cellValue) Then TemplateDisabledId = CType(CType(cellValue, Integer), FunctionCharacterIdEnum)
                                                        Case ColumnEnum.ListDateFormat
                                                            If IsNumeric(cellValue) Then ListDateFormat = CType(CType(cellValue, Integer), ListDateFormatEnum)
                                                        Case ColumnEnum.DefaultSenderId
                                                            If IsNumeric(cellValue) Then
                                                                ' The id is stored before the lookup, so it keeps
                                                                ' the stored number even when the lookup fails and
                                                                ' DefaultSender ends up Nothing.
                                                                DefaultSenderId = CType(cellValue, Integer)
                                                                Try
                                                                    With GlobalData.MyData.Users
                                                                        ' Refresh is called on the global user list before
                                                                        ' ById, each time this column is read.
                                                                        .Refresh()
                                                                        DefaultSender = .ById(DefaultSenderId)
                                                                    End With
                                                                Catch exUsers As Exception
                                                                    ' Any exception from the user refresh or lookup is
                                                                    ' absorbed here. It only clears DefaultSender and
                                                                    ' does not reach the message-box handlers.
                                                                    DefaultSender = Nothing
                                                                End Try
                                                            End If
                                                        Case ColumnEnum.CommandHandling
                                                            If IsNumeric(cellValue) Then CommandHandling = CType(CType(cellValue, Integer), RemoteRequestCommandCommon.CommandHandlingEnum)
                                                        Case ColumnEnum.OpenMarkAlternate
                                                            ' The alternate marks are stored untrimmed, so
                                                            ' spaces around them are kept.
                                                            OpenMarkAlternate = cellValue.ToString()
                                                        Case ColumnEnum.CloseMarkAlternate
                                                            CloseMarkAlternate = cellValue.ToString()
                                                        Case ColumnEnum.OpenMarkRule
                                                            If IsNumeric(cellValue) Then OpenMarkRule = CType(CType(cellValue, Integer), OpenMarkRuleEnum)
                                                        Case ColumnEnum.MachineEventSaveMode
                                                            If IsNumeric(cellValue) Then MachineEventSaveMode = CType(CType(cellValue, Integer), MachineEventSaveModeEnum)
                                                        Case ColumnEnum.MachineEventPostMode
                                                            If IsNumeric(cellValue) Then MachineEventPostMode = CType(CType(cellValue, Integer), MachineEventPostModeEnum)
                                                        Case ColumnEnum.MachineEventPostPath
                                                            ' Trimmed but kept even when empty, which matches
                                                            ' its empty default.
                                                            MachineEventPostPath = cellValue.ToString().Trim()
                                                        Case ColumnEnum.ArgumentSeparatorEvent
                                                            ArgumentSeparatorEvent = cellValue.ToString().Trim()
                                                            ' The fallback keeps the event separator non-empty.
                                                            ' ReplaceArgumentSeparators splits on its
                                                            ' characters, and the split is only defined here for
                                                            ' a non-empty separator.
                                                            If ArgumentSeparatorEvent.Length = 0 Then ArgumentSeparatorEvent = ArgumentSeparatorEventDefault
                                                        Case ColumnEnum.SpaceSubstituteEnable
                                                            SpaceSubstituteEnable = CType(cellValue, Boolean)
                                                        Case ColumnEnum.SpaceSubstituteEvent
                                                            SpaceSubstituteEvent = cellValue.ToString().Trim()
                                                            If SpaceSubstituteEvent.Length = 0 Then SpaceSubstituteEvent = SpaceSubstituteEventDefault
                                                        Case ColumnEnum.IdentifierSubstituteEnable
                                                            IdentifierSubstituteEnable = CType(cellValue, Boolean)
                                                        Case ColumnEnum.IdentifierSubstituteEvent
                                                            IdentifierSubstituteEvent = cellValue.ToString().Trim()
                                                            If IdentifierSubstituteEvent.Length = 0 Then IdentifierSubstituteEvent = IdentifierSubstituteEventDefault
                                                        Case ColumnEnum.EventMacrosTimestampMode
                                                            If IsNumeric(cellValue) Then EventMacrosTimestampMode = CType(CType(cellValue, Integer), EventMacrosTimestampModeEnum)
                                                        Case ColumnEnum.EventMacrosDate
                                                            EventMacrosDate = cellValue.ToString().Trim()
                                                            If EventMacrosDate.Length = 0 Then EventMacrosDate = EventMacrosDateDefault
                                                        Case ColumnEnum.EventMacrosTime
                                                            EventMacrosTime = cellValue.ToString().Trim()
                                                            If EventMacrosTime.Length = 0 Then EventMacrosTime = EventMacrosTimeDefault
                                                        Case ColumnEnum.MachineEventDisplayRunMode
                                                            If IsNumeric(cellValue) Then MachineEventDisplayRunMode = CType(CType(cellValue, Integer), MachineEventDisplayRunModeEnum)
                                                    End Select
                                                End If
                                            End If
                                        Next
                                    Next
                                Next
                            End If
                        Catch x As Exception
                            ' Failures while filling or applying values are shown in a WPF message
                            ' box with the full exception text. Refresh then returns normally with
                            ' whatever had been applied so far.
                            System.Windows.MessageBox.Show(x.ToString())
                        End Try
                    End Using
                End Using
            Catch ex As Exception
                ' Catches failures from building the command or adapter, before any value is
                ' applied; the settings stay at their defaults.
                System.Windows.MessageBox.Show(ex.ToString())
            End Try
        End Using
    End Sub 'Refresh

    Public ReadOnly Property TableName() As String
        Get
            ' The same constant appears unquoted in the SELECT text that Refresh builds.
            Return _tableName
        End Get
    End Property 'TableName

    ''' <summary>
    ''' Column names are the ColumnEnum member names. Renaming a member changes both the WHERE
    ''' column and which database column feeds that setting.
    ''' </summary>
    Private Function ColumnName(ec As ColumnEnum) As String
        Return ec.ToString()
    End Function 'ColumnName

    ''' <summary>
    ''' Puts every setting back to its default and clears DefaultSender. It reads MachineTool.Id, so
    ''' it needs a MachineTool, which Create ensures. It also overwrites values given through the
    ''' two public setters.
    ''' </summary>
    Public Sub RestoreDefaultValues()
        ' ConnectionId is only ever assigned here, from the machine tool.
        ConnectionId = MachineTool.Id
        OpenMark = OpenMarkDefault
        ArgumentSeparator = ArgumentSeparatorDefault
        CloseMark = CloseMarkDefault
        ListPageSize = ListPageSizeDefault
        ListLineWidth = ListLineWidthDefault
        ListRepeatHeaderEnabled = ListRepeatHeaderEnabledDefault
        ListRepeatHeaderInterval = ListRepeatHeaderIntervalDefault
        ListIncludeSequenceNumbers = ListIncludeSequenceNumbersDefault
        ListSelectionIndicator = ListSelectionIndicatorDefault
        ListFilterStyle = ListFilterStyleDefault
        FilterWildCardId = FilterWildCardIdDefault
        FilterEscapeId = FilterEscapeIdDefault
        TemplateDisabledId = TemplateDisabledIdDefault
        ListDateFormat = ListDateFormatDefault
        DefaultSenderId = DefaultSenderIdDefault
        DefaultSender = Nothing
        CommandHandling = CommandHandlingDefault
        OpenMarkAlternate = OpenMarkAlternateDefault
        CloseMarkAlternate = CloseMarkAlternateDefault
        OpenMarkRule = OpenMarkRuleDefault
        MachineEventSaveMode = MachineEventSaveModeDefault
        MachineEventPostMode = MachineEventPostModeDefault
        MachineEventPostPath = MachineEventPostPathDefault
        ArgumentSeparatorEvent = ArgumentSeparatorEventDefault
        SpaceSubstituteEnable = SpaceSubstituteEnableDefault
        SpaceSubstituteEvent = SpaceSubstituteEventDefault
        IdentifierSubstituteEnable = IdentifierSubstituteEnableDefault
        IdentifierSubstituteEvent = IdentifierSubstituteEventDefault
        EventMacrosTimestampMode = EventMacrosTimestampModeDefault
        EventMacrosDate = EventMacrosDateDefault
        EventMacrosTime = EventMacrosTimeDefault
        MachineEventDisplayRunMode = MachineEventDisplayRunModeDefault
    End Sub 'RestoreDefaultValues

    Public Property MachineTool() As MachineTool
        Get
            Return _machineTool
        End Get
        Private Set
            ' Assigned only by the constructor; nothing in this class changes it afterwards.
            _machineTool = Value
        End Set
    End Property 'MachineTool

    'Store machine tool id
    Public Property ConnectionId() As Integer
        Get
            Return _connectionId
        End Get
        Private Set
            _connectionId = Value
        End Set
    End Property 'ConnectionId


    Public Property OpenMark() As String
        Get
            Return _openMark
        End Get
        Private Set
            _openMark = Value
        End Set
    End Property 'OpenMark
    'open parenthesis character to be used for labeling one command in a template 
    Public ReadOnly Property OpenMarkDefault() As String
        Get
            Return _openMarkDefault
        End Get
    End Property 'OpenMarkDefault


    ''' <summary>
    ''' One of only two public setters. It neither trims nor rejects empty text, and a later Refresh
    ''' or RestoreDefaultValues overwrites any value assigned here.
    ''' </summary>
    Public Property ArgumentSeparator() As String
        Get
            Return _argumentSeparator
        End Get
        Set
            _argumentSeparator = Value
        End Set
    End Property 'ArgumentSeparator
    'Comma used to separate attributes of one command
    Public ReadOnly Property ArgumentSeparatorDefault() As String
        Get
            Return _argumentSeparatorDefault
        End Get
    End Property 'ArgumentSeparatorDefault


    Public Property CloseMark() As String
        Get
            Return _closeMark
        End Get
        Private Set
            _closeMark = Value
        End Set
    End Property 'CloseMark
    ' Close parenthesis character to be used with labeling for command template
    Public ReadOnly Property CloseMarkDefault() As String
        Get
            Return _closeMarkDefault
        End Get
    End Property 'CloseMarkDefault


    Public Property ListPageSize() As Integer
        Get
            Return _listPageSize
        End Get
        Private Set
            ' Clamps instead of throwing. A value below ListPageSizeMin gives the minimum and one
            ' above ListPageSizeMax gives the maximum; for example, 0 becomes 10.
            Select Case Value
                Case Is < ListPageSizeMin
                    _listPageSize = ListPageSizeMin
                Case Is > ListPageSizeMax
                    _listPageSize = ListPageSizeMax
                Case Else
                    _listPageSize = Value
            End Select
        End Set
    End Property 'ListPageSize

    Public ReadOnly Property ListPageSizeDefault() As Integer
        Get
            Return _listPageSizeDefault
        End Get
    End Property 'ListPageSizeDefault

    Public ReadOnly Property ListPageSizeMax() As Integer
        Get
            Return _listPageSizeMax
        End Get
    End Property 'ListPageSizeMax

    Public ReadOnly Property ListPageSizeMin() As Integer
        Get
            Return _listPageSizeMin
        End Get
    End Property 'ListPageSizeMin


    Public Property ListLineWidth() As Integer
        Get
            Return _listLineWidth
        End Get
        Private Set
            ' Same clamping with the 80..225 range; for example, 60 becomes 80 and 300 becomes
            ' 225.
            Select Case Value
                Case Is < ListLineWidthMin
                    _listLineWidth = ListLineWidthMin
                Case Is > ListLineWidthMax
                    _listLineWidth = ListLineWidthMax
                Case Else
                    _listLineWidth = Value
            End Select

        End Set
    End Property 'ListLineWidth

    Public ReadOnly Property ListLineWidthDefault() As Integer
        Get
            Return _listLinewidthDefault
        End Get
    End Property 'ListLineWidthDefault

    Public ReadOnly Property ListLineWidthMax() As Integer
        Get
            Return _listLineWidthMax
        End Get
    End Property 'ListLineWidthMax

    Public ReadOnly Property ListLineWidthMin() As Integer
        Get
            Return _listLineWidthMin
        End Get
    End Property 'ListLineWidthMin


    Public Property ListRepeatHeaderEnabled() As Boolean
        Get
            Return _listRepeatHeaderEnabled
        End Get
        Private Set
            _listRepeatHeaderEnabled = Value
        End Set
    End Property 'ListRepeatHeaderEnabled

    Public ReadOnly Property ListRepeatHeaderEnabledDefault() As Boolean
        Get
            Return _listRepeatHeaderEnabledDefault
        End Get
    End Property 'ListRepeatHeaderEnabledDefault


    Public Property ListRepeatHeaderInterval() As Integer
        Get
            Return _listrepeatHeaderInterval
        End Get
        Private Set
            ' Clamps into 20..50, so 10 becomes 20 and 75 becomes 50. The clamp runs whether or
            ' not ListRepeatHeaderEnabled is true.
            Select Case Value
                Case Is < ListRepeatHeaderIntervalMin
                    _listRepeatHeaderInterval = ListRepeatHeaderIntervalMin
                Case Is > ListRepeatHeaderIntervalMax
                    _listRepeatHeaderInterval = ListRepeatHeaderIntervalMax
                Case Else
                    _listRepeatHeaderInterval = Value
            End Select
        End Set
    End Property 'ListRepeatHeaderInterval

    Public ReadOnly Property ListRepeatHeaderIntervalDefault() As Integer
        Get
            Return _listRepeatHeaderIntervalDefault
        End Get
    End Property 'ListRepeatHeaderIntervalDefault

    Public ReadOnly Property ListRepeatHeaderIntervalMax() As Integer
        Get
            Return _listRepeatHeaderIntervalMax
        End Get
    End Property 'ListRepeatHeaderIntervalMax

    Public ReadOnly Property ListRepeatHeaderIntervalMin() As Integer
        Get
            Return _listRepeatHeaderIntervalMin
        End Get
    End Property 'ListRepeatHeaderIntervalMin


    Public Property ListIncludeSequenceNumbers() As Boolean
        Get
            Return _listIncludeSequenceNumbers
        End Get
        Private Set
            _listIncludeSequenceNumbers = Value
        End Set
    End Property 'ListIncludeSequenceNumbers

    Public ReadOnly Property ListIncludeSequenceNumbersDefault() As Boolean
        Get
            Return _listIncludeSequenceNumbersDefault
        End Get
    End Property 'ListIncludeSequenceNumbersDefault


    Public Property ListSelectionIndicator() As String
        Get
            Return _listSelectionIndicator
        End Get
        Private Set
            _listSelectionIndicator = Value
        End Set
    End Property 'ListSelectionIndicator

    Public ReadOnly Property ListSelectionIndicatorDefault() As String
        Get
            Return _listSelectionIndicatorDefault
        End Get
    End Property 'ListSelectionIndicatorDefault


    Public Property ListFilterStyle() As ListFilterStyleEnum
        Get
            Return _listFilterStyle
        End Get
        Private Set
            _listFilterStyle = Value
        End Set
    End Property 'ListFilterStyle

    Public ReadOnly Property ListFilterStyleDefault() As ListFilterStyleEnum
        Get
            Return _listFilterStyleDefault
        End Get
    End Property 'ListFilterStyleDefault
    'There are two ways to filter a list: using wildcard characters, and LIKE expressions
    Public Property FilterWildCardId() As FunctionCharacterIdEnum
        Get
            Return _filterWildCardId
        End Get
        Private Set
            _filterWildCardId = Value
        End Set
    End Property 'FilterWildCardId

    Public ReadOnly Property FilterWildCardIdDefault() As FunctionCharacterIdEnum
        Get
            Return _filterWildCardIdDefault
        End Get
    End Property 'FilterWildCardIdDefault


    Public Property FilterEscapeId() As FunctionCharacterIdEnum
        Get
            Return _filterEscapeId
        End Get
        Private Set
            _filterEscapeId = Value
        End Set
    End Property 'FilterEscapeId

    Public ReadOnly Property FilterEscapeIdDefault() As FunctionCharacterIdEnum
        Get
            Return _filterEscapeIdDefault
        End Get
    End Property 'FilterEscapeIdDefault


    Public Property TemplateDisabledId() As FunctionCharacterIdEnum
        Get
            Return _templateDisabledId
        End Get
        Private Set
            _templateDisabledId = Value
        End Set
    End Property 'TemplateDisabledId

    Public ReadOnly Property TemplateDisabledIdDefault() As FunctionCharacterIdEnum
        Get
            Return _templateDisabledIdDefault
        End Get
    End Property 'TemplateDisabledIdDefault


    ''' <summary>
    ''' The public setter accepts any ListDateFormatEnum value, including undefined numbers. Refresh
    ''' and RestoreDefaultValues overwrite it.
    ''' </summary>
    Public Property ListDateFormat() As ListDateFormatEnum
        Get
            Return _listDateFormat
        End Get
        Set
            _listDateFormat = Value
        End Set
    End Property 'ListDateFormat

    Public ReadOnly Property ListDateFormatDefault() As ListDateFormatEnum
        Get
            Return _listDateFormatDefault
        End Get
    End Property 'ListDateFormatDefault


    ''' <summary>
    ''' A nonzero id does not by itself mean that DefaultSender was found; check DefaultSender as
    ''' well.
    ''' </summary>
    Public Property DefaultSenderId() As Integer
        Get
            Return _defaultSenderId
        End Get
        Private Set
            _defaultSenderId = Value
        End Set
    End Property 'DefaultSenderId

    Public ReadOnly Property DefaultSenderIdDefault() As Integer
        Get
            Return _defaultSenderIdDefault
        End Get
    End Property 'DefaultSenderIdDefault


    ''' <summary>
    ''' Nothing after RestoreDefaultValues and after a failed lookup; otherwise it holds whatever
    ''' the user list's ById returned.
    ''' </summary>
    Public Property DefaultSender() As User
        Get
            Return _defaultSender
        End Get
        Private Set
            _defaultSender = Value
        End Set
    End Property 'DefaultSender

    Public Property CommandHandling() As CommandHandlingEnum
        Get
            Return _commandHandling
        End Get
        Private Set
            _commandHandling = Value
        End Set
    End Property 'CommandHandling

    Public ReadOnly Property CommandHandlingDefault() As CommandHandlingEnum
        Get
            Return _commandHandlingDefault
        End Get
    End Property 'CommandHandlingDefault

    Public Property OpenMarkAlternate() As String
        Get
            Return _openMarkAlternate
        End Get
        Private Set
            _openMarkAlternate = Value
        End Set
    End Property
    Public ReadOnly Property OpenMarkAlternateDefault() As String
        Get
            Return _openMarkAlternateDefault
        End Get
    End Property

    Public Property CloseMarkAlternate() As String
        Get
            Return _closeMarkAlternate
        End Get
        Private Set
            _closeMarkAlternate = Value
        End Set
    End Property
    Public ReadOnly Property CloseMarkAlternateDefault() As String
        Get
            Return _closeMarkAlternateDefault
        End Get
    End Property


    Public Property OpenMarkRule() As OpenMarkRuleEnum
        Get
            Return _openMarkRule
        End Get
        Private Set
            _openMarkRule = Value
        End Set
    End Property

    Public ReadOnly Property OpenMarkRuleDefault() As OpenMarkRuleEnum
        Get
            Return _openMarkRuleDefault
        End Get
    End Property

    'Event Information
    Public Property MachineEventSaveMode() As MachineEventSaveModeEnum
        Get
            Return _machineEventSaveMode
        End Get
        Private Set
            _machineEventSaveMode = Value
        End Set
    End Property
    Public ReadOnly Property MachineEventSaveModeDefault() As MachineEventSaveModeEnum
        Get
            Return _machineEventSaveModeDefault
        End Get
    End Property


    Public Property MachineEventPostMode() As MachineEventPostModeEnum
        Get
            Return _machineEventPostMode
        End Get
        Private Set
            _machineEventPostMode = Value
        End Set
    End Property
    Public ReadOnly Property MachineEventPostModeDefault() As MachineEventPostModeEnum
        Get
            Return _machineEventPostModeDefault
        End Get
    End Property
    ''' <summary>
    ''' A shared list holding one replacement object per ReplacementId, in ascending enum order.
    ''' ArgumentSeparatorEventReplacement tries the candidates in that order.
    ''' </summary>
    Private Class ArgumentSeparatorReplacements
        Private _list As List(Of ArgumentSeparatorReplacement)
        ''' <summary>
        ''' Created on the first access of Replacements, then reused by every instance of the outer
        ''' class.
        ''' </summary>
        Private Shared _replacements As ArgumentSeparatorReplacements = Nothing

        Public ReadOnly Property Values() As ReadOnlyCollection(Of ArgumentSeparatorReplacement)
            Get
                ' Wrapped read-only so that callers cannot add, remove or reorder candidates.
                Return _list.AsReadOnly()
            End Get
        End Property

        Protected Sub New()
            _list = New List(Of ArgumentSeparatorReplacement)
            ' Enum.GetValues returns the members sorted by value, so the list order is Hyphen,
            ' Underscore, QuestionMark, Period.
            For Each rValue As ArgumentSeparatorReplacement.ReplacementId In System.Enum.GetValues(GetType(ArgumentSeparatorReplacement.ReplacementId))
                Dim r As New ArgumentSeparatorReplacement(rValue)
                If r IsNot Nothing Then
                    _list.Add(r)
                End If
            Next rValue
        End Sub 'New
        Public Shared ReadOnly Property Replacements() As ArgumentSeparatorReplacements
            Get
                ' The first access builds the list; every later access returns the same object.
                If _replacements Is Nothing Then _replacements = New ArgumentSeparatorReplacements
                Return _replacements
            End Get
        End Property

    End Class 'ArgumentSeparatorReplacements

    Private Class ArgumentSeparatorReplacement
        Private _id As ReplacementId = ReplacementId.Hyphen
        Private Sub New()
        End Sub 'New

        ''' <summary>
        ''' The only public way to build a candidate, so each one carries an explicit id.
        ''' </summary>
        Public Sub New(idValue As ReplacementId)
            Id = idValue
        End Sub 'New

        Public Property Id() As ReplacementId
            Get
                Return _id
            End Get
            Private Set
                _id = Value
            End Set
        End Property 'Id

        ''' <summary>
        ''' The returned text is both what ReplaceArgumentSeparators inserts and what
        ''' ArgumentSeparatorEventReplacement compares with the event separator; for example,
        ''' Underscore gives "_".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim replacementChar As String
            Select Case Id
                Case ReplacementId.Hyphen
                    replacementChar = "-"
                Case ReplacementId.QuestionMark
                    replacementChar = "?"
                Case ReplacementId.Underscore
                    replacementChar = "_"
                Case ReplacementId.Period
                    replacementChar = "."
                Case Else
                    replacementChar = ""
            End Select 'Id
            Return replacementChar
        End Function 'ToString

        ''' <summary>
        ''' Declaration order fixes the numeric values and therefore the order in which candidates
        ''' are tried. Reordering the members changes which character replaces the separator.
        ''' </summary>
        Public Enum ReplacementId
            Hyphen
            Underscore
            QuestionMark
            Period
        End Enum

    End Class 'ArgumentSeparatorReplacement

    'if allowed, returns replacement for ArgumentSeparatorEvent
    Public Function ReplaceArgumentSeparators(originalText As String) As String
        ' Requires originalText to be non-Nothing, because Contains is called on it. For example,
        ' with the default separator "/" the Hyphen candidate is chosen, so "A/B/C" becomes
        ' "A-B-C".
        Dim argChars As String = ArgumentSeparatorEvent
        Dim replacementText As String
        ' The whole separator must appear before any change is made, but Split then breaks on each
        ' of its characters separately. With a separator "/|", "a/|b" becomes "a--b", while "a/b"
        ' is returned unchanged.
        If originalText.Contains(argChars) Then
            Dim eventArgSepReplacement As ArgumentSeparatorReplacement = ArgumentSeparatorEventReplacement()
            If eventArgSepReplacement Is Nothing Then
                ' Joining with an empty string deletes every separator character from the text.
                replacementText = String.Join("", originalText.Split(argChars.ToCharArray()))
            Else
                replacementText = String.Join(eventArgSepReplacement.ToString(), originalText.Split(argChars.ToCharArray())) 'replace the delimiting separators with the replacement character
            End If

        Else
            ' Text without the separator is returned as the same string, unchanged.
            replacementText = originalText
        End If

        Return replacementText
    End Function 'ReplaceArgumentSeparators

    'gets the next suggested replacement for the default argument separator allowed for machine event serialization
    Private Function ArgumentSeparatorEventReplacement() As ArgumentSeparatorReplacement
        ' Returns the first candidate whose character differs, ignoring case, from the whole event
        ' separator. With "/" that is Hyphen, and with "-" it is Underscore. The candidates are
        ' distinct single characters, so at most one of them is passed over.
        For Each ag As ArgumentSeparatorReplacement In ArgumentSeparatorReplacements.Replacements.Values
            If Not ag.ToString().Equals(ArgumentSeparatorEvent, StringComparison.InvariantCultureIgnoreCase) Then
                Return ag
            End If
        Next
        Return Nothing
    End Function 'ArgumentSeparatorEventReplacement


    Public Property MachineEventPostPath() As String
        Get
            Return _machineEventPostPath
        End Get
        Private Set
            _machineEventPostPath = Value
        End Set
    End Property

    Public ReadOnly Property MachineEventPostPathDefault() As String
        Get
            Return _machineEventPostPathDefault
        End Get
    End Property

    ''' <summary>
    ''' Read fresh on every ReplaceArgumentSeparators call, so a Refresh changes all later results.
    ''' </summary>
    Public Property ArgumentSeparatorEvent() As String
        Get
            Return _argumentSeparatorEvent
        End Get
        Private Set
            _argumentSeparatorEvent = Value
        End Set
    End Property

    Public ReadOnly Property ArgumentSeparatorEventDefault() As String
        Get
            Return _argumentSeparatorEventDefault
        End Get
    End Property
    ''' <summary>
    ''' Loaded with an unguarded CType like the other Boolean settings. The flag and
    ''' SpaceSubstituteEvent are defaulted and loaded independently, so the substitute text keeps
    ''' its value when the flag is off.
    ''' </summary>
    Public Property SpaceSubstituteEnable As Boolean
        Get
            Return _spaceSubstituteEnable
        End Get
        Private Set
            _spaceSubstituteEnable = Value
        End Set
    End Property


    Public ReadOnly Property SpaceSubstituteEnableDefault() As Boolean
        Get
            Return _spaceSubstituteEnableDefault
        End Get
    End Property

    Public Property SpaceSubstituteEvent() As String
        Get
            Return _spaceSubstituteEvent 'asterisk by default if allowed, to use instead of non-delimiting spaces in event data
        End Get
        Private Set
            _spaceSubstituteEvent = Value
        End Set
    End Property

    Public ReadOnly Property SpaceSubstituteEventDefault() As String
        Get
            Return _spaceSubstituteEventDefault 'asterisk by default if allowed, to use instead of non-delimiting spaces in event data
        End Get
    End Property


    ''' <summary>
    ''' Independent of IdentifierSubstituteEvent in the same way. Turning the flag off does not
    ''' clear the substitute text.
    ''' </summary>
    Public Property IdentifierSubstituteEnable As Boolean 'identifier substitution setting
        Get
            Return _identifierSubstituteEnable
        End Get
        Private Set
            _identifierSubstituteEnable = Value
        End Set
    End Property

    Public ReadOnly Property IdentifierSubstituteEnableDefault() As Boolean
        Get
            Return _identifierSubstituteEnableDefault
        End Get
    End Property


    ''' <summary>
    ''' Trimmed on load and never left empty; a blank stored value becomes "+".
    ''' </summary>
    Public Property IdentifierSubstituteEvent() As String
        Get
            Return _identifierSubstituteEvent
        End Get
        Private Set
            _identifierSubstituteEvent = Value
        End Set
    End Property

    Public ReadOnly Property IdentifierSubstituteEventDefault() As String
        Get
            Return _idSubstituteEventDefault
        End Get
    End Property

    ''' <summary>
    ''' Loaded separately from EventMacrosDate and EventMacrosTime. The mode does not clear or alter
    ''' those strings.
    ''' </summary>
    Public Property EventMacrosTimestampMode() As EventMacrosTimestampModeEnum
        Get
            Return _eventMacrosTimestampMode
        End Get
        Private Set
            _eventMacrosTimestampMode = Value
        End Set
    End Property

    Public ReadOnly Property EventMacrosTimestampModeDefault() As EventMacrosTimestampModeEnum
        Get
            Return _eventMacrosTimestampModeDefault
        End Get
    End Property
    ''' <summary>
    ''' Trimmed and never left empty by Refresh; a blank stored value gives EventMacrosDateDefault.
    ''' </summary>
    Public Property EventMacrosDate() As String
        Get
            Return _eventMacrosDate
        End Get
        Private Set
            _eventMacrosDate = Value
        End Set
    End Property

    Public ReadOnly Property EventMacrosDateDefault() As String
        Get
            Return _eventMacrosDateDefault
        End Get
    End Property
    Public Property EventMacrosTime() As String
        Get
            Return _eventMacrosTime
        End Get
        Private Set
            _eventMacrosTime = Value
        End Set
    End Property

    Public ReadOnly Property EventMacrosTimeDefault() As String
        Get
            Return _eventMacrosTimeDefault
        End Get
    End Property

    ''' <summary>
    ''' Defaults to Enable. Like the other event modes, it is read as an integer and cast without
    ''' range checks.
    ''' </summary>
    Public Property MachineEventDisplayRunMode() As MachineEventDisplayRunModeEnum
        Get
            Return _machineEventDisplayRunMode
        End Get
        Private Set
            _machineEventDisplayRunMode = Value
        End Set
    End Property
    Public ReadOnly Property MachineEventDisplayRunModeDefault() As MachineEventDisplayRunModeEnum
        Get
            Return _machineEventDisplayRunModeDefault
        End Get
    End Property
    ''' <summary>
    ''' For Refresh to load a setting, the member's name must equal a column caption in the table,
    ''' ignoring case. The member order plays no part in loading.
    ''' </summary>
    Private Enum ColumnEnum
        ConnectionId             '0 - Primary Key
        OpenMark                 '1
        ArgumentSeparator        '2
        CloseMark                '3
        ListPageSize             '4
        ListLineWidth            '5
        ListRepeatHeaderEnabled  '6
        ListRepeatHeaderInterval '7
        ListIncludeSequenceNumbers ' 8
        ListSelectionIndicator
        ListFilterStyle
        FilterWildCardId
        FilterEscapeId
        TemplateDisabled
        ListDateFormat
        DefaultSenderId
        CommandHandling
        OpenMarkAlternate
        CloseMarkAlternate
        OpenMarkRule
        MachineEventSaveMode
        MachineEventPostMode
        MachineEventPostPath
        ArgumentSeparatorEvent
        SpaceSubstituteEnable
        SpaceSubstituteEvent
        IdentifierSubstituteEnable
        IdentifierSubstituteEvent
        EventMacrosTimestampMode
        EventMacrosDate
        EventMacrosTime
        MachineEventDisplayRunMode
    End Enum 'ColumnEnum

    ''' <summary>
    ''' Stored in the database by integer value, so DeleteCommandFromSource is 0 and
    ''' KeepCommandInSource is 1. Reordering the members would change what stored numbers mean, and
    ''' this applies to every enum below.
    ''' </summary>
    Public Enum CommandHandlingEnum
        DeleteCommandFromSource
        KeepCommandInSource
    End Enum

    ''' <summary>
    ''' HasNoTimestampMacros is 0 and SupportsTimestampMacros, the default, is 1.
    ''' </summary>
    Public Enum EventMacrosTimestampModeEnum
        HasNoTimestampMacros
        SupportsTimestampMacros
    End Enum

    ''' <summary>
    ''' Settings hold these ids by integer value; for example, Asterisk is 0 and Slash is 2. This
    ''' class does not map them to actual characters.
    ''' </summary>
    Public Enum FunctionCharacterIdEnum
        Asterisk
        Percent
        Slash
        Backslash
        Period
        Plus
        Hyphen
        Dollar
        CommercialAt
        Ampersand
        CrossHatch
        Question
        Exclamation
        Equals
        Caret
        Tilde
        Underscore
        Semicolon
        Quote
        VerticalBar
        AngleLeft
        AngleRight
        BraceLeft
        BraceRight
        BracketLeft
        BracketRight
        Apostrophe
    End Enum

    ''' <summary>
    ''' Stored as 0, 1 or 2 in declaration order, and MonthDayYear, 0, is the default.
    ''' </summary>
    Public Enum ListDateFormatEnum
        MonthDayYear
        DayMonthYear
        YearMonthDay
    End Enum

    ''' <summary>
    ''' WildCardCharacter is 0 and is the default; LikeExpressions is 1.
    ''' </summary>
    Public Enum ListFilterStyleEnum
        WildCardCharacter
        LikeExpressions
    End Enum

    ''' <summary>
    ''' In this enum and the two that follow, Disable is 0 and Enable is 1, matching the stored
    ''' integers.
    ''' </summary>
    Public Enum MachineEventDisplayRunModeEnum
        Disable
        Enable
    End Enum

    Public Enum MachineEventPostModeEnum
        Disable
        Enable
    End Enum

    Public Enum MachineEventSaveModeEnum
        Disable
        Enable
    End Enum

    ''' <summary>
    ''' IsRequired is 0 and is the default; IsOptional is 1.
    ''' </summary>
    Public Enum OpenMarkRuleEnum
        IsRequired
        IsOptional
    End Enum

End Class 'RemoteRequestCommandCommon
