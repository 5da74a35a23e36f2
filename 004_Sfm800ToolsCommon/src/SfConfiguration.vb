' Provides typed, read-only access to settings stored as name/type/value rows in the Configuration
' table, and falls back to built-in defaults when a row is missing. The constructor fills one
' descriptor per EPropertyId, indexed by the enum's integer value, with the stored name, OleDb
' type and default. Each public property calls CCIPropertyGet. That method returns the cached
' value if the descriptor is marked Setup. Otherwise it opens a primary-database connection, or
' uses a supplied merge connection, and hands off to CCIPropertyGetUsing to query, parse and cache
' the value. Outside merging, a value that was read successfully is kept for the life of the
' instance.
Option Explicit On
Option Strict On

Imports Sfm800DbStructure

Public Class SfConfiguration
    ''' <summary>
    ''' Table and column names used to build the lookup query: the name column is matched against a
    ''' descriptor's FieldName, and the type and value columns drive parsing.
    ''' </summary>
    Private Const TableName As String = "Configuration"
    Private Const m_cfgcPropertyNameField As String = "PropertyName"
    Private Const m_cfgcPropertyTypeField As String = "PropertyType"
    Private Const m_cfgcPropertyValueField As String = "PropertyValue"

    ''' <summary>
    ''' Each member's integer value is used directly as an index into m_afdsFieldDefs, so members
    ''' must keep their default 0-based, gap-free numbering. The order here need not match the Case
    ''' order in DataStructureSetup.
    ''' </summary>
    Private Enum EPropertyId
        ReportFilterPreferredStartOfDayTimeStyle
        ReportFilterYearQuarterMonthPreferredStyle
        MachineEventMonitorStatusDataItemId
        ReportFilterStartOfDayTime
        ReportFilterFirstDayOfWeek
        ReportFilterFiscalYearStyle
        ReportFilterFiscalYearPeriod
        ReportFilterFiscalQuarterMonthLengths
        ReportFilterLongFiscal4thQuarterMonthLengths
        SfmChartsCombineSessionsTimespan
        SfmChartsUpdateInterval
    End Enum

    ''' <summary>
    ''' Per-property descriptor: FieldName is the PropertyName looked up, DefaultValue is used when
    ''' no row exists, Value holds the last value read, and Setup marks Value as final so later gets
    ''' skip the database.
    ''' </summary>
    Private Structure UPropertyData
        Public FieldName As String
        Public OldName As String
        Public Setup As Boolean
        Public Value As Object
        Public DefaultValue As Object
        Public TypeId As OleDb.OleDbType
        Public AlwaysFetch As Boolean
        Public Converted As Boolean
        Public CheckOldName As Boolean
    End Structure

    Private m_afdsFieldDefs() As UPropertyData

    Public Sub New()
        MyBase.New()

        DataStructureSetup()

        Exit Sub
    End Sub

    Private Sub DataStructureSetup()
        Dim strFieldName As String = ""
        Dim strOldName As String = ""
        Dim objDefaultValue As Object = Nothing
        Dim intFieldTypeId As OleDb.OleDbType

        Dim pida As System.Array = [Enum].GetValues(GetType(EPropertyId))
        ' Sized from the enum's value count, so the 11 members give slots 0 to 10.
        ReDim m_afdsFieldDefs(pida.Length - 1)
        For Each pid As EPropertyId In pida
            ' Reset on each iteration and left False by every case, so no property is marked
            ' AlwaysFetch or CheckOldName.
            Dim blnAlwaysFetch As Boolean = False
            Dim blnCheckOldName As Boolean = False

            ' The name, type and default locals are declared outside the loop, so a new
            ' EPropertyId member without its own Case would silently inherit the previous member's
            ' settings.
            Select Case pid
                Case EPropertyId.ReportFilterPreferredStartOfDayTimeStyle
                    strFieldName = "Report Filter Preferred Start Of Day Time"
                    strOldName = Nothing
                    intFieldTypeId = OleDb.OleDbType.Integer
                    objDefaultValue = ChartFilterTimeSpan.EReportFilterStartOfDayTimeStyleId.Standard
                Case EPropertyId.ReportFilterYearQuarterMonthPreferredStyle
                    strFieldName = "Report Filter Year-Quarter-Month Preferred Style"
                    strOldName = Nothing
                    intFieldTypeId = OleDb.OleDbType.Integer
                    objDefaultValue = ChartFilterTimeSpan.EReportFilterYearQuarterMonthStyleId.Calendar
                Case EPropertyId.SfmChartsCombineSessionsTimespan
                    strFieldName = "SFM Charts Combine Sessions Timespan"
                    strOldName = Nothing
                    intFieldTypeId = OleDb.OleDbType.Integer
                    ' Stored as minutes; the Long default is narrowed by CInt in
                    ' SfmChartsCombineSessionsTimespan, giving 15 minutes when no row exists.
                    objDefaultValue = 15L
                Case EPropertyId.SfmChartsUpdateInterval
                    strFieldName = "SFM Charts Update Interval"
                    strOldName = Nothing
                    intFieldTypeId = OleDb.OleDbType.Integer
                    objDefaultValue = 1L
                Case EPropertyId.MachineEventMonitorStatusDataItemId
                    strFieldName = "Machine Event Monitor Status Data Item Id"
                    strOldName = Nothing
                    intFieldTypeId = OleDb.OleDbType.Integer
                    ' Evaluated once, when the configuration object is constructed, not when the
                    ' property is first requested.
                    objDefaultValue = MyData.MachineEventHandler.DataItems.MonitorStatusDataItemDefaultId
                Case EPropertyId.ReportFilterStartOfDayTime
                    strFieldName = "Report Filter Start Time Of Day"
                    strOldName = Nothing
                    intFieldTypeId = OleDb.OleDbType.Date
                    objDefaultValue = TimeSerial(0, 0, 0)
                Case EPropertyId.ReportFilterFirstDayOfWeek
                    strFieldName = "Report Filter First Day Of Week"
                    strOldName = Nothing
                    intFieldTypeId = OleDb.OleDbType.Integer
                    objDefaultValue = SfConstants.EReportFilterDayOfWeekId.Sunday
                Case EPropertyId.ReportFilterFiscalYearStyle
                    strFieldName = "Report Filter Fiscal Year Style"
                    strOldName = Nothing
                    intFieldTypeId = OleDb.OleDbType.Integer
                    objDefaultValue = SfConstants.EReportFilterFiscalYearStyleId.StartWithNamedMonthFirstDayOfMonth
                Case EPropertyId.ReportFilterFiscalYearPeriod
                    strFieldName = "Report Filter Fiscal Year Period"
                    strOldName = Nothing
                    intFieldTypeId = OleDb.OleDbType.Integer
                    objDefaultValue = SfConstants.EReportFilterFiscalYearPeriodId.JanuaryToDecember
                Case EPropertyId.ReportFilterFiscalQuarterMonthLengths
                    strFieldName = "Report Filter Fiscal Quarter Month Lengths"
                    strOldName = Nothing
                    intFieldTypeId = OleDb.OleDbType.Integer
                    objDefaultValue = SfConstants.EReportFilterFiscalQuarterMonthLengthsId.ML_4_4_5
                Case EPropertyId.ReportFilterLongFiscal4thQuarterMonthLengths
                    strFieldName = "Report Filter Long Fiscal 4th Quarter Month Lengths"
                    strOldName = Nothing
                    intFieldTypeId = OleDb.OleDbType.Integer
                    objDefaultValue = SfConstants.EReportFilterLongFiscal4thQuarterMonthLengthsId.ML_4_5_5
            End Select

            ' Writes the slot whose index is the enum value, matching how CCIPropertyGet reads it
            ' back with CInt(pid).
            With m_afdsFieldDefs(pid)
                .FieldName = strFieldName
                .OldName = strOldName
                .CheckOldName = blnCheckOldName
                .AlwaysFetch = blnAlwaysFetch
                .TypeId = intFieldTypeId
                .DefaultValue = objDefaultValue
            End With
        Next

        Exit Sub
    End Sub

    ''' <summary>
    ''' Returns the day before the configured first day of week, e.g. Monday gives Sunday and Sunday
    ''' wraps to Saturday; reading it triggers a configuration read through
    ''' ReportFilterFirstDayOfWeek. A stored number outside 0 to 6 matches no Case, and the Get then
    ''' returns the enum's zero value, Sunday.
    ''' </summary>
    Public ReadOnly Property ReportFilterLastDayOfWeek() As SfConstants.EReportFilterDayOfWeekId
        Get
            Select Case ReportFilterFirstDayOfWeek
                Case SfConstants.EReportFilterDayOfWeekId.Sunday
                    Return SfConstants.EReportFilterDayOfWeekId.Saturday
                Case SfConstants.EReportFilterDayOfWeekId.Monday
                    Return SfConstants.EReportFilterDayOfWeekId.Sunday
                Case SfConstants.EReportFilterDayOfWeekId.Tuesday
                    Return SfConstants.EReportFilterDayOfWeekId.Monday
                Case SfConstants.EReportFilterDayOfWeekId.Wednesday
                    Return SfConstants.EReportFilterDayOfWeekId.Tuesday
                Case SfConstants.EReportFilterDayOfWeekId.Thursday
                    Return SfConstants.EReportFilterDayOfWeekId.Wednesday
                Case SfConstants.EReportFilterDayOfWeekId.Friday
                    Return SfConstants.EReportFilterDayOfWeekId.Thursday
                Case SfConstants.EReportFilterDayOfWeekId.Saturday
                    Return SfConstants.EReportFilterDayOfWeekId.Friday
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Like the other enum getters, this casts the boxed value from CCIPropertyGet straight to the
    ''' enum type, with no range check on the stored integer.
    ''' </summary>
    Public ReadOnly Property ReportFilterFiscalQuarterMonthLengths() As SfConstants.EReportFilterFiscalQuarterMonthLengthsId
        Get
            Return CType(CCIPropertyGet(EPropertyId.ReportFilterFiscalQuarterMonthLengths), SfConstants.EReportFilterFiscalQuarterMonthLengthsId)
        End Get
    End Property

    Public ReadOnly Property ReportFilterLongFiscal4thQuarterMonthLengths() As SfConstants.EReportFilterLongFiscal4thQuarterMonthLengthsId
        Get
            Return CType(CCIPropertyGet(EPropertyId.ReportFilterLongFiscal4thQuarterMonthLengths), SfConstants.EReportFilterLongFiscal4thQuarterMonthLengthsId)
        End Get
    End Property

    Public ReadOnly Property ReportFilterFirstDayOfWeek() As SfConstants.EReportFilterDayOfWeekId
        Get
            Return CType(CCIPropertyGet(EPropertyId.ReportFilterFirstDayOfWeek), SfConstants.EReportFilterDayOfWeekId)
        End Get
    End Property

    Public ReadOnly Property ReportFilterFiscalYearPeriod() As SfConstants.EReportFilterFiscalYearPeriodId
        Get
            Return CType(CCIPropertyGet(EPropertyId.ReportFilterFiscalYearPeriod), SfConstants.EReportFilterFiscalYearPeriodId)
        End Get
    End Property

    Public ReadOnly Property ReportFilterFiscalYearStyle() As SfConstants.EReportFilterFiscalYearStyleId
        Get
            Return CType(CCIPropertyGet(EPropertyId.ReportFilterFiscalYearStyle), SfConstants.EReportFilterFiscalYearStyleId)
        End Get
    End Property

    ''' <summary>
    ''' A row typed Date or DBTimeStamp arrives already parsed as a Date; otherwise CDate converts
    ''' whatever value was returned. The default is midnight.
    ''' </summary>
    Public ReadOnly Property ReportFilterStartOfDayTime() As Date
        Get
            Return CDate(CCIPropertyGet(EPropertyId.ReportFilterStartOfDayTime))
        End Get
    End Property

    Public ReadOnly Property ReportFilterPreferredStartOfDayTimeStyle() As ChartFilterTimeSpan.EReportFilterStartOfDayTimeStyleId
        Get
            Return CType(CCIPropertyGet(EPropertyId.ReportFilterPreferredStartOfDayTimeStyle), ChartFilterTimeSpan.EReportFilterStartOfDayTimeStyleId)
        End Get
    End Property

    Public ReadOnly Property ReportFilterYearQuarterMonthPreferredStyle() As ChartFilterTimeSpan.EReportFilterYearQuarterMonthStyleId
        Get
            Return CType(CCIPropertyGet(EPropertyId.ReportFilterYearQuarterMonthPreferredStyle), ChartFilterTimeSpan.EReportFilterYearQuarterMonthStyleId)
        End Get
    End Property

    ''' <summary>
    ''' Example: a row with PropertyType Integer and PropertyValue 30 parses to 30 and yields a
    ''' 30-minute span; with no row, the default 15 gives 15 minutes.
    ''' </summary>
    Public ReadOnly Property SfmChartsCombineSessionsTimespan() As TimeSpan
        Get
            Return TimeSpan.FromMinutes(CInt(CCIPropertyGet(EPropertyId.SfmChartsCombineSessionsTimespan)))
        End Get
    End Property

    Public ReadOnly Property SfmChartsUpdateInterval() As TimeSpan
        Get
            Return TimeSpan.FromMinutes(CInt(CCIPropertyGet(EPropertyId.SfmChartsUpdateInterval)))
        End Get
    End Property

    Public ReadOnly Property MachineEventMonitorStatusDataItemId() As Integer
        Get
            Return CInt(CCIPropertyGet(EPropertyId.MachineEventMonitorStatusDataItemId))
        End Get
    End Property

    ''' <summary>
    ''' Passing cnnMerge clears Setup first, which forces a fresh read from that connection even if
    ''' a primary value was cached. If blnCustomName is True and strCustomName is non-empty, that
    ''' name is queried instead of the descriptor's FieldName.
    ''' </summary>
    Private Function CCIPropertyGet(ByVal pid As SfConfiguration.EPropertyId, Optional ByVal blnCustomName As Boolean = False, Optional ByVal strCustomName As String = Nothing, Optional ByVal cnnMerge As OleDb.OleDbConnection = Nothing) As Object
        Dim intId As Integer

        intId = CInt(pid)
        If (cnnMerge IsNot Nothing) Then
            '---- We are here because we are merging data.
            m_afdsFieldDefs(intId).Setup = False
        End If
        If (m_afdsFieldDefs(intId).Setup) Then
            '---- We already have a value; forget the default;
            '---- this is really the final value.
            Return m_afdsFieldDefs(intId).Value
        Else
            If (cnnMerge Is Nothing) Then
                ' Without a merge connection, each uncached read opens its own primary connection,
                ' which is disposed when the Using block ends after CCIPropertyGetUsing returns.
                Using cnnPrimary = New OleDb.OleDbConnection(DbConfig.ConnectionString(DbConfiguration.EDbType.Primary))
                    cnnPrimary.Open()
                    Return CCIPropertyGetUsing(pid, blnCustomName, strCustomName, cnnPrimary, False)
                End Using
            Else
                ' cnnMerge is neither opened nor closed here, so the caller must pass it already
                ' open and remains responsible for closing it.
                Return CCIPropertyGetUsing(pid, blnCustomName, strCustomName, cnnMerge, True)
            End If
        End If
    End Function

    Private Function CCIPropertyGetUsing(ByVal pid As EPropertyId, ByVal blnCustomName As Boolean, ByVal strCustomName As String, ByVal oCnn As OleDb.OleDbConnection, ByVal blnMerging As Boolean) As Object
        Dim enmFieldType As OleDb.OleDbType
        Dim objValue As Object
        Dim strName As String
        Dim strQuery As String
        Dim strValue As String
        Dim cmd As OleDb.OleDbCommand
        Dim dr As OleDb.OleDbDataReader
        Dim ix As Integer
        Dim intId As Integer

        intId = CInt(pid)
        ' Len of Nothing is 0, so a missing custom name falls back to FieldName; either way the
        ' result is cached in pid's slot.
        If (blnCustomName And (Len(strCustomName) > 0)) Then
            strName = strCustomName
        Else
            strName = m_afdsFieldDefs(intId).FieldName
        End If
        ' OleDb binds '?' placeholders by position, so the parameter name added below does not
        ' affect which value is matched.
        strQuery = "SELECT * FROM " & SQLDelimit(TableName) & " WHERE " & SQLDelimit(m_cfgcPropertyNameField) & " = ?"
        cmd = oCnn.CreateCommand
        cmd.CommandText = strQuery
        cmd.Parameters.AddWithValue(m_cfgcPropertyNameField, strName)
        ' Set before the query runs, so if ExecuteReader or parsing throws, Value holds the
        ' default while Setup stays False, and the next get retries the read.
        m_afdsFieldDefs(intId).Value = m_afdsFieldDefs(intId).DefaultValue
        dr = cmd.ExecuteReader
        Using dr
            ' Only the first matching row is used; any further rows with the same name are
            ' ignored.
            If (dr.Read) Then
                Dim intCount As Integer

                intCount = dr.FieldCount
                For ix = 0 To (intCount - 1)
                    enmFieldType = CType(dr.Item(m_cfgcPropertyTypeField), OleDb.OleDbType)
                    strValue = CStr(dr.Item(m_cfgcPropertyValueField))
                    ' The stored PropertyType, not the descriptor's TypeId, decides how the text
                    ' is parsed. Anything other than the listed types is kept as the raw string,
                    ' and a value that fails to parse throws out of the getter.
                    Select Case enmFieldType
                        Case OleDb.OleDbType.Date, OleDb.OleDbType.DBTimeStamp
                            objValue = Date.Parse(strValue)
                        Case OleDb.OleDbType.Boolean
                            objValue = CBool(strValue)
                        Case OleDb.OleDbType.SmallInt
                            objValue = Short.Parse(strValue)
                        Case OleDb.OleDbType.Integer
                            objValue = Integer.Parse(strValue)
                        Case Else
                            objValue = strValue
                    End Select
                    m_afdsFieldDefs(intId).Value = objValue
                Next
            Else
                ' No row exists for this name, so the default is used and, outside merging, cached
                ' as final.
                m_afdsFieldDefs(intId).Value = m_afdsFieldDefs(intId).DefaultValue
            End If
        End Using
        ' After a merge read, Setup stays False, so the next normal get goes back to the primary
        ' database instead of reusing the merge source's value.
        m_afdsFieldDefs(intId).Setup = (Not blnMerging) And (Not m_afdsFieldDefs(intId).AlwaysFetch)
        Return m_afdsFieldDefs(intId).Value
    End Function
End Class
