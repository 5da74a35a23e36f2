' Holds the filter settings of a chart or report. It builds them either from a Report3Filter XML
' element or from chart parameters for the export and OEE cases. FromXmlElement walks the root's
' children and hands each known section to a private GetElement helper, which writes through
' private setters; if any helper returns False, the whole parse yields Nothing. RefreshTimeSpan
' must then run to turn the stored ChartFilterTimeSpan choice into concrete start and end fields,
' which StartDateTime, EndDateTime and the description properties read. StartDateTime, EndDateTime
' and GetShift cache their result on first read, so time settings changed afterwards are not
' reflected there.
Imports Sfm800DbStructure
Imports System.Xml
Imports System.Xml.Linq

Public Class ChartFilter

#Region "Xml reading"

	''' <summary>
	''' Only the root name is compared ignoring case. Every child name below is matched against
	''' these constants through XName equality, which is case-sensitive and expects the names in no
	''' XML namespace.
	''' </summary>
	Private Const m_strcBaseElement As String = "Report3Filter"
	Private Const m_strcElementSerial As String = "Serial"
	Private Const m_strcElementResourceCollection As String = "ResourceCollection"
	Private Const m_strcElementUser As String = "User"
	Private Const m_strcElementDocuments As String = "Documents"
	Private Const m_strcElementDncFile As String = "DncFile"
	Private Const m_strcElementControlledDocument As String = "ControlledDocument"
	Private Const m_strcElementPacket As String = "Packet"
	Private Const m_strcElementEvent As String = "MachineEvent"
	Private Const m_strcElementEventDataItem As String = "DataItem"
	Private Const m_strcElementEventValue As String = "Value"
	Private Const m_strcElementEventIdentifierValue As String = "Identifier"
	Private Const m_strcElementEventIdentifierAsString As String = "IdentifierAsString"
	Private Const m_strcElementExcel7DayDaySegmentTypeId As String = "Excel7DayDaySegmentTypeId"
	Private Const m_strcElementSecondaryEventSelection As String = "SecondaryEventSelection"
	Private Const m_strcElementSecondaryEventSelectionItem As String = "Item"
	Private Const m_strcElementMachineSelection As String = "MachineSelection"
	Private Const m_strcElementMachine As String = "Machine"
	Private Const m_strcElementTimeShift As String = "TimeShift"
	Private Const m_strcElementTimeShiftStart As String = "Start"
	Private Const m_strcElementTimeShiftEnd As String = "End"
	Private Const m_strcElementTimeSpan As String = "TimeSpan"
	''' <summary>
	''' Attribute on the TimeShift element itself, read with GetAttributeBoolean rather than the
	''' Enabled attribute helper used elsewhere.
	''' </summary>
	Private Const m_strcAttributeTimeShiftSpansMidnight As String = "SpansMidnight"

	''' <summary>
	''' Leaves PrimaryConnectionString at its empty default; CreateEmpty and both TryMake factories
	''' use this form.
	''' </summary>
	Private Sub New()

	End Sub
	''' <summary>
	''' Only FromXmlElement uses this overload, so only parsed filters carry a connection string.
	''' </summary>
	Private Sub New(ByVal strPrimaryConnectionString As String)
		Me.PrimaryConnectionString = strPrimaryConnectionString
	End Sub
	''' <summary>
	''' Returns Nothing for a null root, or when the Serial text, a time shift value, an enabled
	''' event value or a time span section fails to parse. A root whose name is not Report3Filter is
	''' not rejected: the freshly built, empty filter is returned. Unknown children are skipped. A
	''' repeated child overwrites the earlier values, except machine entries and secondary event
	''' keys, which accumulate.
	''' </summary>
	Public Shared Function FromXmlElement(ByVal strPrimaryConnectionString As String, ByVal eRoot As XElement) As ChartFilter
		Dim f As New ChartFilter(strPrimaryConnectionString)

		If eRoot Is Nothing Then
			Return Nothing
		End If

		If eRoot.Name.ToString.Equals(m_strcBaseElement, StringComparison.InvariantCultureIgnoreCase) = True Then
			Dim e As XElement
			Dim lngSerial As Integer
			Dim eName As XName
			For Each e In eRoot.Elements

				eName = e.Name
				If eName = m_strcElementSerial Then
					' Serial is the one top-level value parsed inline. Non-numeric or
					' out-of-Integer-range text, such as "12a", rejects the whole filter, while a
					' missing Serial element leaves it 0.
					If Integer.TryParse(e.Value, lngSerial) = True Then
						f.Serial = lngSerial
					Else
						Return Nothing
					End If
				ElseIf eName = m_strcElementResourceCollection Then
					' The Enabled flag and the key are taken independently, so the key text is
					' stored even when the flag is off.
					f.EnabledResourceCollection = GetAttributeEnabled(e)
					f.ResourceCollectionObjectKey = e.Value
				ElseIf eName = m_strcElementUser Then
					f.EnabledUser = GetAttributeEnabled(e)
					f.UserObjectKey = e.Value
				ElseIf eName = m_strcElementDocuments Then
					If ChartFilter.GetElementDocuments(f, e) = False Then
						Return Nothing
					End If

				ElseIf eName = m_strcElementEvent Then
					' The event children depend on each other's order; see GetElementEvent.
					If ChartFilter.GetElementEvent(f, e) = False Then
						Return Nothing
					End If

				ElseIf eName = m_strcElementMachineSelection Then
					If ChartFilter.GetElementMachineSelection(f, e) = False Then
						Return Nothing
					End If

				ElseIf eName = m_strcElementTimeShift Then
					If ChartFilter.GetElementTimeShift(f, e) = False Then
						Return Nothing
					End If

				ElseIf eName = m_strcElementTimeSpan Then
					If ChartFilter.GetElementTimeSpan(f, e) = False Then
						Return Nothing
					End If

				End If
			Next
		End If

		Return f
	End Function

	''' <summary>
	''' Builds a fresh filter for the export-status view, replacing any filter passed in f. The time
	''' span choice comes from enmEST and is resolved at once against the status reference time,
	''' which is also passed as the special date; in the default Normal_7Day mode that date is not
	''' used. One machine, the status machine, is added, and machineTool receives its lookup from
	''' MyData.MachineTools. EnabledMachineSelection and EnabledEventDataItem stay False even though
	''' the list and key are filled.
	''' </summary>
	Public Shared Function TryMakeExportEventStatus(ByVal chp As ChartParameters, ByVal enmEST As ChartParameters.EExportStatusTimespan, ByRef machineTool As MachineTool, ByRef f As ChartFilter) As Boolean
		f = New ChartFilter
		Dim ts As ChartFilterTimeSpan = Nothing
		Dim entry As MachineSelectionEntry
		If ChartFilterTimeSpan.TryMakeExportEventStatus(enmEST, ts) = False Then
			Return False
		End If

		f.TimeSpanSpecification = ts
		' Must follow the assignment above, because RefreshTimeSpan reads TimeSpanSpecification.
		f.RefreshTimeSpan(chp.Status.ReferenceTime, chp.Status.ReferenceTime)
		entry = MachineSelectionEntry.MachineIdToMachineSelectionEntry(chp.Status.MachineId)
		If entry Is Nothing Then
			Return False
		End If

		f.MachineSelectionList.Add(entry)
		machineTool = MyData.MachineTools.ItemByKey(entry.Key)
		f.EventDataItemObjectKey = chp.Status.DataItemKey
		Return True
	End Function

	''' <summary>
	''' Unlike the export factory, this one reuses a filter passed in f and only appends to it.
	''' Calling it twice on the same filter therefore lists the machine twice and overwrites the
	''' data item key. No time span is resolved here; the filter keeps whatever time fields it
	''' already had, or none for a new one.
	''' </summary>
	Public Shared Function TryMakeEvaluateOEEDataPerformanceDataFilter(ByVal chp As ChartParameters, ByRef machineTool As MachineTool, ByRef f As ChartFilter) As Boolean
		Dim entry As MachineSelectionEntry
		If f Is Nothing Then
			f = New ChartFilter
		End If

		entry = MachineSelectionEntry.MachineIdToMachineSelectionEntry(chp.Status.MachineId)
		If entry Is Nothing Then
			Return False
		End If

		f.MachineSelectionList.Add(entry)
		machineTool = MyData.MachineTools.ItemByKey(entry.Key)
		f.EventDataItemObjectKey = chp.Status.DataItemKey
		Return True
	End Function

	''' <summary>
	''' When the Documents element is not enabled, its children are not read, so the three keys keep
	''' their previous values (empty on a fresh filter). Only null arguments make it return False.
	''' </summary>
	Private Shared Function GetElementDocuments(ByVal f As ChartFilter, ByVal eBase As XElement) As Boolean
		If f Is Nothing OrElse eBase Is Nothing Then Return False

		f.EnabledDocument = GetAttributeEnabled(eBase)
		If f.EnabledDocument = True Then
			Dim e As XElement
			Dim eName As XName
			For Each e In eBase.Elements
				eName = e.Name
				If eName = m_strcElementDncFile Then
					f.DncFileObjectKey = e.Value
				ElseIf eName = m_strcElementControlledDocument Then
					f.ControlledDocumentObjectKey = e.Value
				ElseIf eName = m_strcElementPacket Then
					f.PacketObjectKey = e.Value
				End If
			Next
		End If

		Return True
	End Function
	''' <summary>
	''' Children are processed in document order. Value, Identifier, IdentifierAsString and
	''' SecondaryEventSelection are read only while EnabledEventDataItem is True, so a DataItem
	''' element with Enabled on must come before them; placed after them, they are silently ignored.
	''' Only an enabled Value whose text is not an Integer fails the parse.
	''' </summary>
	Private Shared Function GetElementEvent(ByVal f As ChartFilter, ByVal eBase As XElement) As Boolean
		If f Is Nothing OrElse eBase Is Nothing Then Return False

		Dim e As XElement
		Dim lngValue As Integer
		Dim eName As XName
		For Each e In eBase.Elements
			eName = e.Name
			If eName = m_strcElementEventDataItem Then
				f.EnabledEventDataItem = GetAttributeEnabled(e)
				f.EventDataItemObjectKey = e.Value
			ElseIf eName = m_strcElementEventValue Then
				If f.EnabledEventDataItem = True Then
					f.EnabledEventValue = GetAttributeEnabled(e)
					If f.EnabledEventValue = True Then
						If Integer.TryParse(e.Value, lngValue) = True Then
							f.EventValueNumber = lngValue
						Else
							Return False
						End If
					End If
				End If
			ElseIf eName = m_strcElementEventIdentifierValue Then
				If f.EnabledEventDataItem = True Then
					' Unlike Value, the identifier text is stored even when its own Enabled flag
					' is off.
					f.EnabledEventIdentifier = GetAttributeEnabled(e)
					f.EventIdentifierValue = e.Value
				End If

			ElseIf eName = m_strcElementEventIdentifierAsString Then
				If f.EnabledEventDataItem = True Then
					f.EventIdentifierAsString = e.Value
				End If

			ElseIf eName = m_strcElementSecondaryEventSelection Then
				If f.EnabledEventDataItem = True Then
					' Items are appended to the key list, so a second SecondaryEventSelection
					' element adds to the first rather than replacing it.
					ChartFilter.GetElementEventSecondaryEventSelection(f, e)
				End If
			End If
		Next

		Return True
	End Function
	''' <summary>
	''' Collects the text of every Item child into SecondaryEventSelectionObjectKeyList, in order
	''' and including duplicates or empty text; other child names are skipped.
	''' </summary>
	Private Shared Function GetElementEventSecondaryEventSelection(ByVal f As ChartFilter, ByVal eBase As XElement) As Boolean
		If f Is Nothing OrElse eBase Is Nothing Then Return False

		Dim e As XElement
		Dim eName As XName
		For Each e In eBase.Elements
			eName = e.Name
			If eName = m_strcElementSecondaryEventSelectionItem Then
				f.SecondaryEventSelectionObjectKeyList.Add(e.Value)
			End If
		Next

	End Function
	''' <summary>
	''' Has no null check; it is reached only from FromXmlElement's loop, where eBase is an existing
	''' child. When disabled, no Machine children are read and the list stays as it was. FromXml
	''' returns an entry for every non-null element, so each Machine child adds one entry.
	''' </summary>
	Private Shared Function GetElementMachineSelection(ByVal f As ChartFilter, ByVal eBase As XElement) As Boolean
		f.EnabledMachineSelection = GetAttributeEnabled(eBase)

		If f.EnabledMachineSelection = True Then
			Dim e As XElement
			Dim eName As XName
			Dim m As MachineSelectionEntry
			For Each e In eBase.Elements
				eName = e.Name
				If eName = m_strcElementMachine Then
					m = MachineSelectionEntry.FromXml(e)
					If m Is Nothing = False Then
						f.MachineSelectionList.Add(m)
					End If
				End If
			Next
		End If

		Return True
	End Function
	''' <summary>
	''' Start and End texts are parsed with DateTime.TryParse under the current culture even when
	''' their Enabled flag is off, so unparsable text in a disabled element still rejects the whole
	''' filter. Only the time of day of these values is used later, by GetShift.
	''' </summary>
	Private Shared Function GetElementTimeShift(ByVal f As ChartFilter, ByVal eBase As XElement) As Boolean
		f.TimeShiftSpansMidnight = GetAttributeBoolean(eBase, m_strcAttributeTimeShiftSpansMidnight)
		Dim e As XElement
		Dim dtm As DateTime
		Dim eName As XName
		For Each e In eBase.Elements
			eName = e.Name
			If eName = m_strcElementTimeShiftStart Then
				f.EnabledTimeShiftStart = GetAttributeEnabled(e)
				If DateTime.TryParse(e.Value, dtm) = True Then
					f.TimeShiftStart = dtm
				Else
					Return False
				End If

			ElseIf eName = m_strcElementTimeShiftEnd Then
				f.EnabledTimeShiftEnd = GetAttributeEnabled(e)
				If DateTime.TryParse(e.Value, dtm) = True Then
					f.TimeShiftEnd = dtm
				Else
					Return False
				End If
			End If
		Next
		Return True
	End Function
	''' <summary>
	''' When no spec is stored, the first read stores and returns
	''' ChartFilterTimeSpan.DefaultObject(). A filter parsed without a TimeSpan element therefore
	''' resolves that default choice in RefreshTimeSpan.
	''' </summary>
	Public Property TimeSpanSpecification() As ChartFilterTimeSpan
		Get
			If Me.m_TimeSpanSpecification Is Nothing Then
				Me.m_TimeSpanSpecification = ChartFilterTimeSpan.DefaultObject()
			End If
			Return Me.m_TimeSpanSpecification
		End Get
		Private Set(ByVal value As ChartFilterTimeSpan)
			Me.m_TimeSpanSpecification = value
		End Set
	End Property
	''' <summary>
	''' Fails, and so rejects the whole filter, when Load yields Nothing or a TimeSpanChoice integer
	''' that is not an ETimeSpanChoice member. Only a validated spec replaces the current one.
	''' </summary>
	Private Shared Function GetElementTimeSpan(ByVal f As ChartFilter, ByVal eBase As XElement) As Boolean
		Dim t As ChartFilterTimeSpan
		t = ChartFilterTimeSpan.Load(eBase)
		If t Is Nothing = False Then
			If [Enum].IsDefined(GetType(ChartFilterTimeSpan.ETimeSpanChoice), t.TimeSpanChoice) = True Then
				f.TimeSpanSpecification = t
				Return True
			Else
				Return False
			End If
		Else
			Return False
		End If

	End Function
	''' <summary>
	''' Resolves TimeSpanSpecification into the eight TimeSpan start and end fields, relative to
	''' dtmUpdateTime. dtmSpecialDate is used only in Special_1Day mode, where it overwrites
	''' SpecialDisplayDate on every call. StartDateTime and EndDateTime cache their first result, so
	''' they should not be read before this call.
	''' </summary>
	Public Sub RefreshTimeSpan(ByVal dtmUpdateTime As DateTime, ByVal dtmSpecialDate As DateTime)
		Dim spec As ChartFilterTimeSpan = Me.TimeSpanSpecification
		Dim dtmActualStart As DateTime = dtmUpdateTime
		Dim blnUseActualEndDate As Boolean = False
		Dim dtmActualEnd As DateTime = dtmUpdateTime
		Dim tsOnlyTime As TimeSpan

		Dim eMode As ChartFilter.EDisplayMode = Me.DisplayMode

		If eMode = ChartFilter.EDisplayMode.Special_1Day Then
			Me.SpecialDisplayDate = dtmSpecialDate
		End If

		If spec Is Nothing = False Then

			' A choice outside the enum, or one with no Case below, changes no field.
			If [Enum].IsDefined(GetType(ChartFilterTimeSpan.ETimeSpanChoice), spec.TimeSpanChoice) = True Then
				Select Case spec.TimeSpanChoice
					Case ChartFilterTimeSpan.ETimeSpanChoice.All
					Case ChartFilterTimeSpan.ETimeSpanChoice.Today,
								 ChartFilterTimeSpan.ETimeSpanChoice.LastFull7DaysIncludingToday,
								 ChartFilterTimeSpan.ETimeSpanChoice.Yesterday,
								 ChartFilterTimeSpan.ETimeSpanChoice.LastFull7DaysExcludingToday,
								 ChartFilterTimeSpan.ETimeSpanChoice.ThisWeek,
								 ChartFilterTimeSpan.ETimeSpanChoice.LastWeek,
								 ChartFilterTimeSpan.ETimeSpanChoice.Last4Weeks,
								 ChartFilterTimeSpan.ETimeSpanChoice.Last13Weeks,
								 ChartFilterTimeSpan.ETimeSpanChoice.Last52_53Weeks,
								 ChartFilterTimeSpan.ETimeSpanChoice.Last3Months,
								 ChartFilterTimeSpan.ETimeSpanChoice.Last12Months,
								 ChartFilterTimeSpan.ETimeSpanChoice.MonthCalendarCurrentMonth,
								 ChartFilterTimeSpan.ETimeSpanChoice.MonthCalendarCurrentQuarter,
								 ChartFilterTimeSpan.ETimeSpanChoice.MonthCalendarCurrentYear,
								 ChartFilterTimeSpan.ETimeSpanChoice.MonthCalendarPreviousMonth,
								 ChartFilterTimeSpan.ETimeSpanChoice.MonthCalendarPreviousQuarter,
								 ChartFilterTimeSpan.ETimeSpanChoice.MonthCalendarPreviousYear

						' Only the relative choices compute dates here. WholeTimeSpan copies the
						' stored values, while All leaves every TimeSpan field as it was. No Enabled
						' flag is ever reset to False, so values from an earlier call remain.
						If GetTimeSpanRelativeLimit(dtmUpdateTime, spec.TimeSpanChoice, spec.TimeSpanChooseStartOfDayTimeStyle, spec.TimeSpanChooseYearQuarterMonthStyle, dtmActualStart, blnUseActualEndDate, dtmActualEnd) = True Then

							' Only the date part is kept here; the time of day is carried
							' separately in TimeSpanStartTime. With ReportStartOfDay and a
							' computed start at 06:00:00, StartDate becomes that day at midnight
							' and StartTime is TimeSerial(6, 0, 0). A start exactly at midnight
							' sets no time. A start at 00:00:00.5 gives TimeSerial(0, 0, 0),
							' because fractions of a second are dropped.
							Me.EnabledTimeSpanStartDate = True
							Me.TimeSpanStartDate = dtmActualStart.Date
							If spec.TimeSpanChooseStartOfDayTimeStyle = ChartFilterTimeSpan.EReportFilterStartOfDayTimeStyleId.ReportStartOfDay Then
								tsOnlyTime = dtmActualStart.TimeOfDay
								If tsOnlyTime.TotalSeconds > 0 Then
									Me.EnabledTimeSpanStartTime = True
									Me.TimeSpanStartTime = TimeSerial(dtmActualStart.Hour, dtmActualStart.Minute, dtmActualStart.Second)
								End If
							End If
							' With blnUseActualEndDate False the end is left open by this call.
							' The end time follows the same midnight rule as the start.
							If blnUseActualEndDate = True Then
								Me.EnabledTimeSpanEndDate = True
								Me.TimeSpanEndDate = dtmActualEnd.Date
								If spec.TimeSpanChooseStartOfDayTimeStyle = ChartFilterTimeSpan.EReportFilterStartOfDayTimeStyleId.ReportStartOfDay Then
									tsOnlyTime = dtmActualEnd.TimeOfDay
									If tsOnlyTime.TotalSeconds > 0 Then
										Me.EnabledTimeSpanEndTime = True
										Me.TimeSpanEndTime = TimeSerial(dtmActualEnd.Hour, dtmActualEnd.Minute, dtmActualEnd.Second)
									End If
								End If
							End If

						End If

					' Copies all four flags and values from the spec as stored, so a fixed range
					' does not depend on dtmUpdateTime.
					Case ChartFilterTimeSpan.ETimeSpanChoice.WholeTimeSpan
						Me.EnabledTimeSpanStartDate = spec.EnabledTimeSpanStartDate
						Me.TimeSpanStartDate = spec.TimeSpanStartDate

						Me.EnabledTimeSpanStartTime = spec.EnabledTimeSpanStartTime
						Me.TimeSpanStartTime = spec.TimeSpanStartTime

						Me.EnabledTimeSpanEndDate = spec.EnabledTimeSpanEndDate
						Me.TimeSpanEndDate = spec.TimeSpanEndDate

						Me.EnabledTimeSpanEndTime = spec.EnabledTimeSpanEndTime
						Me.TimeSpanEndTime = spec.TimeSpanEndTime

				End Select
			End If

		End If

	End Sub
	''' <summary>
	''' Set only through the FromXmlElement constructor; filters from the other factories hold an
	''' empty string.
	''' </summary>
	Public Property PrimaryConnectionString() As String
		Get
			Return Me.m_strPrimaryConnectionString
		End Get
		Private Set(ByVal value As String)
			Me.m_strPrimaryConnectionString = value
		End Set
	End Property

#End Region

#Region "Properties"

	''' <summary>
	''' Backing field for TimeSpanSpecification. It stays Nothing until a TimeSpan element is
	''' parsed, a factory sets it, or the getter fills in the default.
	''' </summary>
	Private m_TimeSpanSpecification As ChartFilterTimeSpan = Nothing
	Private m_strPrimaryConnectionString As String = ""

#End Region



	''' <summary>
	''' Stays 0 unless FromXmlElement parsed a Serial element.
	''' </summary>
	Private m_intSerial As Integer = 0
	Public Property Serial() As Integer
		Get
			Return Me.m_intSerial
		End Get
		Private Set(ByVal value As Integer)
			Me.m_intSerial = value
		End Set
	End Property


	Private m_blnEnabledResourceCollection As Boolean = False
	Public Property EnabledResourceCollection() As Boolean
		Get
			Return Me.m_blnEnabledResourceCollection
		End Get
		Private Set(ByVal value As Boolean)
			Me.m_blnEnabledResourceCollection = value
		End Set
	End Property
	Private m_strResourceCollectionObjectKey As String = ""
	Public Property ResourceCollectionObjectKey() As String
		Get
			Return Me.m_strResourceCollectionObjectKey
		End Get
		Private Set(ByVal value As String)
			Me.m_strResourceCollectionObjectKey = value
		End Set
	End Property

	Private m_blnEnabledUser As Boolean = False
	Public Property EnabledUser() As Boolean
		Get
			Return Me.m_blnEnabledUser
		End Get
		Private Set(ByVal value As Boolean)
			Me.m_blnEnabledUser = value
		End Set
	End Property
	Private m_strUserObjectKey As String = ""
	Public Property UserObjectKey() As String
		Get
			Return Me.m_strUserObjectKey
		End Get
		Private Set(ByVal value As String)
			Me.m_strUserObjectKey = value
		End Set
	End Property

	Private m_blnEnabledDocument As Boolean = False
	Public Property EnabledDocument() As Boolean
		Get
			Return Me.m_blnEnabledDocument
		End Get
		Private Set(ByVal value As Boolean)
			Me.m_blnEnabledDocument = value
		End Set
	End Property

	Private m_strDncFileObjectKey As String = ""
	Public Property DncFileObjectKey() As String
		Get
			Return Me.m_strDncFileObjectKey
		End Get
		Private Set(ByVal value As String)
			Me.m_strDncFileObjectKey = value
		End Set
	End Property
	''' <summary>
	''' Derives the numeric id from the last colon-separated part of DncFileObjectKey, so "abc:42"
	''' gives 42 and "42" also gives 42. It returns 0 when documents are disabled, the key is empty,
	''' or the last part is not an Integer, as in "abc:x".
	''' </summary>
	Public ReadOnly Property DncFileId() As Integer
		Get
			If Me.EnabledDocument = True Then
				Dim lngId As Integer
				If Me.DncFileObjectKey.Length > 0 Then
					Dim parts() As String = Me.DncFileObjectKey.Split(New Char() {":"c})
					lngId = 0
					If Integer.TryParse(parts.Last, lngId) = True Then
						Return lngId
					End If
				End If
			Else ' not enabled
			End If

			Return 0
		End Get
	End Property

	Private m_strControlledDocumentObjectKey As String = ""
	Public Property ControlledDocumentObjectKey() As String
		Get
			Return Me.m_strControlledDocumentObjectKey
		End Get
		Private Set(ByVal value As String)
			Me.m_strControlledDocumentObjectKey = value
		End Set
	End Property


	Private m_strPacketObjectKey As String = ""
	Public Property PacketObjectKey() As String
		Get
			Return Me.m_strPacketObjectKey
		End Get
		Private Set(ByVal value As String)
			Me.m_strPacketObjectKey = value
		End Set
	End Property

	''' <summary>
	''' Gates the other event settings during parsing; see GetElementEvent.
	''' </summary>
	Private m_blnEnabledEventDataItem As Boolean = False
	Public Property EnabledEventDataItem() As Boolean
		Get
			Return Me.m_blnEnabledEventDataItem
		End Get
		Private Set(ByVal value As Boolean)
			Me.m_blnEnabledEventDataItem = value
		End Set
	End Property

	Private m_strEventDataItemObjectKey As String = ""
	Public Property EventDataItemObjectKey() As String
		Get
			Return Me.m_strEventDataItemObjectKey
		End Get
		Private Set(ByVal value As String)
			Me.m_strEventDataItemObjectKey = value
		End Set
	End Property

	Private m_blnEnabledEventValue As Boolean
	Public Property EnabledEventValue() As Boolean
		Get
			Return Me.m_blnEnabledEventValue
		End Get
		Private Set(ByVal value As Boolean)
			Me.m_blnEnabledEventValue = value
		End Set
	End Property


	Private m_intEventValueNumber As Integer = 0
	Public Property EventValueNumber() As Integer
		Get
			Return Me.m_intEventValueNumber
		End Get
		Private Set(ByVal intValue As Integer)
			Me.m_intEventValueNumber = intValue
		End Set
	End Property


	Private m_blnEnabledEventIdentifier As Boolean = False
	Public Property EnabledEventIdentifier() As Boolean
		Get
			Return Me.m_blnEnabledEventIdentifier
		End Get
		Private Set(ByVal value As Boolean)
			Me.m_blnEnabledEventIdentifier = value
		End Set
	End Property


	Private m_strEventIdentifierValue As String = ""
	Public Property EventIdentifierValue() As String
		Get
			Return Me.m_strEventIdentifierValue
		End Get
		Private Set(ByVal strValue As String)
			Me.m_strEventIdentifierValue = strValue
		End Set
	End Property

	Private m_strEventIdentifierAsString As String = ""
	Public Property EventIdentifierAsString() As String
		Get
			Return Me.m_strEventIdentifierAsString
		End Get
		Private Set(ByVal strValue As String)
			Me.m_strEventIdentifierAsString = strValue
		End Set
	End Property


	Private m_blnEnabledMachineSelection As Boolean = False
	Public Property EnabledMachineSelection() As Boolean
		Get
			Return Me.m_blnEnabledMachineSelection
		End Get
		Private Set(ByVal value As Boolean)
			Me.m_blnEnabledMachineSelection = value
		End Set
	End Property


	''' <summary>
	''' Filled by the parser and the factories through the private MachineSelectionList. Callers see
	''' only the read-only view below.
	''' </summary>
	Private _MachineSelectionList As Generic.List(Of MachineSelectionEntry) = New Generic.List(Of MachineSelectionEntry)
	Private ReadOnly Property MachineSelectionList() As Generic.List(Of MachineSelectionEntry)
		Get
			Return Me._MachineSelectionList
		End Get
	End Property
	''' <summary>
	''' AsReadOnly wraps the live list, so the view reflects entries added later.
	''' </summary>
	Public ReadOnly Property MachineSelection() As ObjectModel.ReadOnlyCollection(Of MachineSelectionEntry)
		Get
			Return Me.MachineSelectionList.AsReadOnly
		End Get
	End Property


	Private m_listSecondaryEventSelectionObjectKeyList As New Generic.List(Of String)
	''' <summary>
	''' Returned as the list itself, so callers can add or remove keys, which
	''' GetFilteredEventDataItemList then reads.
	''' </summary>
	Public ReadOnly Property SecondaryEventSelectionObjectKeyList() As Generic.List(Of String)
		Get
			Return Me.m_listSecondaryEventSelectionObjectKeyList
		End Get
	End Property

	Private m_blnTimeShiftSpansMidnight As Boolean = False
	Public Property TimeShiftSpansMidnight() As Boolean
		Get
			Return Me.m_blnTimeShiftSpansMidnight
		End Get
		Private Set(ByVal value As Boolean)
			Me.m_blnTimeShiftSpansMidnight = value
		End Set
	End Property

	Private m_blnEnabledTimeShiftStart As Boolean = False
	Public Property EnabledTimeShiftStart() As Boolean
		Get
			Return Me.m_blnEnabledTimeShiftStart
		End Get
		Private Set(ByVal value As Boolean)
			Me.m_blnEnabledTimeShiftStart = value
		End Set
	End Property

	Private m_dtmTimeShiftStart As DateTime
	Public Property TimeShiftStart() As DateTime
		Get
			Return Me.m_dtmTimeShiftStart
		End Get
		Private Set(ByVal value As DateTime)
			Me.m_dtmTimeShiftStart = value
		End Set
	End Property

	Private m_blnEnabledTimeShiftEnd As Boolean = False
	Public Property EnabledTimeShiftEnd() As Boolean
		Get
			Return Me.m_blnEnabledTimeShiftEnd
		End Get
		Private Set(ByVal value As Boolean)
			Me.m_blnEnabledTimeShiftEnd = value
		End Set
	End Property

	Private m_dtmTimeShiftEnd As DateTime
	Public Property TimeShiftEnd() As DateTime
		Get
			Return Me.m_dtmTimeShiftEnd
		End Get
		Private Set(ByVal value As DateTime)
			Me.m_dtmTimeShiftEnd = value
		End Set
	End Property

	''' <summary>
	''' Built from the TimeSpan start fields on first read and then kept. RefreshTimeSpan does not
	''' clear it, so later changes to those fields do not show here.
	''' </summary>
	Private _startDateTime As MEvStartEndDateTime = Nothing
	Public Property StartDateTime() As MEvStartEndDateTime
		Get
			If Me._startDateTime Is Nothing Then
				Me.StartDateTime = Me.MakeStartDateTime()
			End If
			Return Me._startDateTime
		End Get
		Private Set(value As MEvStartEndDateTime)
			Me._startDateTime = value
		End Set
	End Property
	''' <summary>
	''' Maps the two flags to three shapes: no start, a date-only start, or the date plus the time
	''' of day of TimeSpanStartTime. The time flag without the date flag yields CreateNone.
	''' </summary>
	Private Function MakeStartDateTime() As MEvStartEndDateTime
		If Me.EnabledTimeSpanStartDate = True Then
			If Me.EnabledTimeSpanStartTime = True Then
				Return MEvStartEndDateTime.CreateDateTime(MEvStartEndDateTime.ETypeId.Start,
																									Me.TimeSpanStartDate,
																									Me.TimeSpanStartTime.TimeOfDay)
			Else
				Return MEvStartEndDateTime.CreateDateOnly(MEvStartEndDateTime.ETypeId.Start,
																									Me.TimeSpanStartDate)
			End If
		Else
			Return MEvStartEndDateTime.CreateNone()
		End If
	End Function
	''' <summary>
	''' Cached the same way as StartDateTime.
	''' </summary>
	Private _endDateTime As MEvStartEndDateTime = Nothing
	Public Property EndDateTime() As MEvStartEndDateTime
		Get
			If Me._endDateTime Is Nothing Then
				Me.EndDateTime = Me.MakeEndDateTime()
			End If
			Return Me._endDateTime
		End Get
		Private Set(value As MEvStartEndDateTime)
			Me._endDateTime = value
		End Set
	End Property
	''' <summary>
	''' Mirrors MakeStartDateTime for the end fields, using ETypeId.End.
	''' </summary>
	Private Function MakeEndDateTime() As MEvStartEndDateTime
		If Me.EnabledTimeSpanEndDate = True Then
			If Me.EnabledTimeSpanEndTime = True Then
				Return MEvStartEndDateTime.CreateDateTime(MEvStartEndDateTime.ETypeId.End,
																									Me.TimeSpanEndDate,
																									Me.TimeSpanEndTime.TimeOfDay)
			Else
				Return MEvStartEndDateTime.CreateDateOnly(MEvStartEndDateTime.ETypeId.End,
																									Me.TimeSpanEndDate)
			End If
		Else
			Return MEvStartEndDateTime.CreateNone()
		End If
	End Function


	Private m_blnEnabledTimeSpanStartDate As Boolean = False
	Public Property EnabledTimeSpanStartDate() As Boolean
		Get
			Return Me.m_blnEnabledTimeSpanStartDate
		End Get
		Private Set(ByVal value As Boolean)
			Me.m_blnEnabledTimeSpanStartDate = value
		End Set
	End Property
	''' <summary>
	''' RefreshTimeSpan stores a midnight value here, while WholeTimeSpan copies whatever the spec
	''' holds.
	''' </summary>
	Private m_dtmTimeSpanStartDate As DateTime
	Public Property TimeSpanStartDate() As DateTime
		Get
			Return Me.m_dtmTimeSpanStartDate
		End Get
		Private Set(ByVal value As DateTime)
			Me.m_dtmTimeSpanStartDate = value
		End Set
	End Property
	Private m_blnEnabledTimeSpanStartTime As Boolean = False
	Public Property EnabledTimeSpanStartTime() As Boolean
		Get
			Return Me.m_blnEnabledTimeSpanStartTime
		End Get
		Private Set(ByVal value As Boolean)
			Me.m_blnEnabledTimeSpanStartTime = value
		End Set
	End Property
	''' <summary>
	''' Only its TimeOfDay is used when it is combined with the start date.
	''' </summary>
	Private m_dtmTimeSpanStartTime As DateTime
	Public Property TimeSpanStartTime() As DateTime
		Get
			Return Me.m_dtmTimeSpanStartTime
		End Get
		Private Set(ByVal value As DateTime)
			Me.m_dtmTimeSpanStartTime = value
		End Set
	End Property
	Private m_blnEnabledTimeSpanEndDate As Boolean = False
	Public Property EnabledTimeSpanEndDate() As Boolean
		Get
			Return Me.m_blnEnabledTimeSpanEndDate
		End Get
		Private Set(ByVal value As Boolean)
			Me.m_blnEnabledTimeSpanEndDate = value
		End Set
	End Property
	Private m_dtmTimeSpanEndDate As DateTime
	Public Property TimeSpanEndDate() As DateTime
		Get
			Return Me.m_dtmTimeSpanEndDate
		End Get
		Private Set(ByVal value As DateTime)
			Me.m_dtmTimeSpanEndDate = value
		End Set
	End Property
	Private m_blnEnabledTimeSpanEndTime As Boolean = False
	Public Property EnabledTimeSpanEndTime() As Boolean
		Get
			Return Me.m_blnEnabledTimeSpanEndTime
		End Get
		Private Set(ByVal value As Boolean)
			Me.m_blnEnabledTimeSpanEndTime = value
		End Set
	End Property
	Private m_dtmTimeSpanEndTime As DateTime
	Public Property TimeSpanEndTime() As DateTime
		Get
			Return Me.m_dtmTimeSpanEndTime
		End Get
		Private Set(ByVal value As DateTime)
			Me.m_dtmTimeSpanEndTime = value
		End Set
	End Property
	''' <summary>
	''' Adds the time of day of TimeSpanStartTime to the start date, so a start date at midnight
	''' plus a 06:30 start time gives 06:30 on that date. Without the time flag the bare date is
	''' returned. Within this class it is read only when EnabledTimeSpanStartDate is True.
	''' </summary>
	Public ReadOnly Property TimeSpanStartDateAndTime() As DateTime
		Get
			If Me.EnabledTimeSpanStartDate = True Then
				If Me.EnabledTimeSpanStartTime = True Then
					Return Me.TimeSpanStartDate + Me.TimeSpanStartTime.TimeOfDay
				Else
					Return Me.TimeSpanStartDate
				End If
			End If
		End Get
	End Property
	''' <summary>
	''' Same combination as the start, applied to the end date and end time.
	''' </summary>
	Public ReadOnly Property TimeSpanEndDateAndTime() As DateTime
		Get
			If Me.EnabledTimeSpanEndDate = True Then
				If Me.EnabledTimeSpanEndTime = True Then
					Return Me.TimeSpanEndDate + Me.TimeSpanEndTime.TimeOfDay
				Else
					Return Me.TimeSpanEndDate
				End If
			End If
		End Get
	End Property
	''' <summary>
	''' Gives a filter with no settings: empty keys, no machines, Normal_7Day mode, and the default
	''' time span once TimeSpanSpecification is first read.
	''' </summary>
	Public Shared Function CreateEmpty() As ChartFilter
		Return New ChartFilter
	End Function

#Region "Descriptions"
	''' <summary>
	''' Concatenating a DateTime with &amp; converts it using the current culture's format, so the
	''' text varies by locale. When only an end is enabled, the result is "To " followed by the end
	''' value; when neither is enabled, it is an empty string.
	''' </summary>
	Public ReadOnly Property TimeSpanDescription() As String
		Get
			If Me.EnabledTimeSpanStartDate = True Then
				If Me.EnabledTimeSpanEndDate = True Then
					Return "From " & Me.TimeSpanStartDateAndTime & " To " & Me.TimeSpanEndDateAndTime
				Else
					Return "From " & Me.TimeSpanStartDateAndTime
				End If
			Else
				If Me.EnabledTimeSpanEndDate = True Then
					Return "To " & Me.TimeSpanEndDateAndTime
				Else
					Return ""
				End If
			End If
		End Get
	End Property

	''' <summary>
	''' The wording depends on Parameters.ChartType. For utilization and one-day summary charts,
	''' several selected machines read as "selected" only when the refreshed machine list is larger:
	''' 3 of 5 gives "For selected machines", 5 of 5 gives "For all machines", and no selection also
	''' means all. MyData.MachineTools is refreshed before each count or lookup. The single-machine
	''' branches show the login too when Parameters.IsUpdateable is True.
	''' </summary>
	Public ReadOnly Property MachineSelectionDescription() As String
		Get
			Dim ms As MachineTool
			Select Case Parameters.ChartType
				Case ChartParameters.EChartType.MachineUtilization,
							 ChartParameters.EChartType.Machine1DaySummary

					Dim lngCnt As Integer = Me.MachineSelection.Count
					If lngCnt > 1 Then
						MyData.MachineTools.Refresh()
						If MyData.MachineTools.Count > Me.MachineSelection.Count Then
							Return "For selected machines"
						Else
							Return "For all machines"
						End If
					ElseIf lngCnt = 1 Then
						MyData.MachineTools.Refresh()
						ms = MyData.MachineTools.ItemByKey(Me.MachineSelection(0).Key)
						If Parameters.IsUpdateable = True Then
							Return "For selected machine: " & ms.NameAndLogin
						Else
							' view only
							Return "For selected machine: " & ms.Name
						End If
					Else
						Return "For all machines"
					End If

				' These chart types describe only the first selected machine, even when more are
				' listed, and give an empty string when none are selected.
				Case ChartParameters.EChartType.Machine7Day,
							 ChartParameters.EChartType.Machine1DayDetails,
							 ChartParameters.EChartType.DncFileDownload,
							 ChartParameters.EChartType.DncFileUpload,
							 ChartParameters.EChartType.DncFileTransfer

					Dim lngCount As Integer = Me.MachineSelection.Count
					If lngCount > 0 Then
						MyData.MachineTools.Refresh()
						ms = MyData.MachineTools.ItemByKey(Me.MachineSelection(0).Key)
						If Parameters.IsUpdateable = True Then
							Return "For selected machine: " & ms.NameAndLogin
						Else
							' view only
							Return "For selected machine: " & ms.Name
						End If
					Else
						Return ""
					End If

				Case Else
					Return "unknown report type"
			End Select
		End Get
	End Property

	''' <summary>
	''' Chooses whether RefreshTimeSpan also tracks a single special display date.
	''' </summary>
	Public Enum EDisplayMode As Integer
		Normal_7Day = 0
		Special_1Day = 1
	End Enum

	Private m_enmDisplayMode As ChartFilter.EDisplayMode = ChartFilter.EDisplayMode.Normal_7Day ' start with default
	''' <summary>
	''' Changed only by UseSpecial1Day; RefreshTimeSpan checks it to decide whether to overwrite
	''' SpecialDisplayDate.
	''' </summary>
	Public Property DisplayMode() As ChartFilter.EDisplayMode
		Get
			Return Me.m_enmDisplayMode
		End Get
		Private Set(ByVal value As ChartFilter.EDisplayMode)
			Me.m_enmDisplayMode = value
		End Set
	End Property

	Private Shift As MEvShift = Nothing
	''' <summary>
	''' Builds the shift window once and caches it. With no enabled bound, the window is the whole
	''' day, 00:00:00 to 23:59:59, with the filter flag off and SpansMidnight forced False. With
	''' only the start enabled at 22:00, the result is 22:00 to 23:59:59, with the filter on and
	''' SpansMidnight taken from the XML attribute. Only the time of day of the stored DateTimes
	''' counts.
	''' </summary>
	Public Function GetShift() As MEvShift
		If Me.Shift Is Nothing Then
			Dim blnUseFilter As Boolean = False
			Dim tsStart As TimeSpan = TimeSpan.FromDays(0)
			Dim tsEnd As TimeSpan = TimeSpan.FromDays(1).Subtract(TimeSpan.FromSeconds(1))
			Dim blnSpansMidnight As Boolean = False

			If Me.EnabledTimeShiftStart = True Then
				blnUseFilter = True
				tsStart = Me.TimeShiftStart.TimeOfDay
			End If

			If Me.EnabledTimeShiftEnd = True Then
				blnUseFilter = True
				tsEnd = Me.TimeShiftEnd.TimeOfDay
			End If

			If blnUseFilter = True Then
				blnSpansMidnight = Me.TimeShiftSpansMidnight
			End If

			Me.Shift = MEvShift.Create(blnUseFilter, tsStart, tsEnd, blnSpansMidnight)
		End If
		Return Me.Shift

	End Function
	''' <summary>
	''' Switches to Special_1Day. Setting SpecialBaseDate also resets SpecialDisplayDate to the same
	''' date, until RefreshTimeSpan or a caller moves it.
	''' </summary>
	Public Sub UseSpecial1Day(ByVal dtmBaseDate As DateTime)
		Me.DisplayMode = ChartFilter.EDisplayMode.Special_1Day
		Me.SpecialBaseDate = dtmBaseDate
	End Sub


	Private m_dtmSpecialBaseDate As DateTime
	Public Property SpecialBaseDate() As DateTime
		Get
			Return Me.m_dtmSpecialBaseDate
		End Get
		Private Set(ByVal value As DateTime)
			Me.m_dtmSpecialBaseDate = value

			' Keeps the display date in step whenever the base date is set.
			Me.SpecialDisplayDate = Me.SpecialBaseDate
		End Set
	End Property
	Private m_dtmSpecialDisplayDate As DateTime
	''' <summary>
	''' The only property here with a public setter, so callers can move the displayed day without
	''' changing the base date.
	''' </summary>
	Public Property SpecialDisplayDate() As DateTime
		Get
			Return Me.m_dtmSpecialDisplayDate
		End Get
		Set(ByVal value As DateTime)
			Me.m_dtmSpecialDisplayDate = value
		End Set
	End Property
#End Region




#Region "Event methods"

	''' <summary>
	''' Looks up the primary data item by EventDataItemObjectKey; the list method below treats a
	''' Nothing result as no selection.
	''' </summary>
	Public Function GetEventDataItemObject() As MEvDataItem
		Return MyData.MachineEventHandler.DataItems.ItemByKey(EventDataItemObjectKey)
	End Function

	''' <summary>
	''' Returns the primary item first, then each secondary item found by key, in key-list order.
	''' Unknown keys are skipped, and any item whose ItemId equals the primary's is left out. Only
	''' that comparison is made, so a secondary key listed twice appears twice. With no primary item
	''' the list is empty, even when secondary keys exist.
	''' </summary>
	Public Function GetFilteredEventDataItemList() As Generic.List(Of MEvDataItem)
		Dim lst As New Generic.List(Of MEvDataItem)
		Dim deis As MEvDataItems = MyData.MachineEventHandler.DataItems
		Dim deiOfInterest As MEvDataItem = Me.GetEventDataItemObject
		If deiOfInterest Is Nothing = True Then Return lst

		lst.Add(deiOfInterest)
		Dim deiFilter As MEvDataItem
		For Each strKey As String In Me.SecondaryEventSelectionObjectKeyList
			deiFilter = deis.ItemByKey(strKey)
			If deiFilter Is Nothing = False Then
				If deiOfInterest.ItemId.Equals(deiFilter.ItemId) = False Then
					lst.Add(deiFilter)
				End If
			End If
		Next
		Return lst
	End Function
#End Region

	''' <summary>
	''' Wraps one machine key. Both constructors are private, so instances come only from FromXml or
	''' MachineIdToMachineSelectionEntry.
	''' </summary>
	Public Class MachineSelectionEntry

#Region "Data"
		Private _key As String = ""
#End Region

#Region "Constructor"
		Private Sub New()

		End Sub
		Private Sub New(ByVal key As String)
			Me.Key = key
		End Sub
#End Region

#Region "Properties"
		Public Property Key() As String
			Get
				Return Me._key
			End Get
			Private Set(ByVal value As String)
				Me._key = value
			End Set
		End Property
#End Region

#Region "Factory"
		''' <summary>
		''' Uses the element text as the key without checking it, so an empty element gives an entry
		''' with an empty key.
		''' </summary>
		Public Shared Function FromXml(ByVal e As System.Xml.Linq.XElement) As MachineSelectionEntry
			If e Is Nothing = True Then Return Nothing
			Return New MachineSelectionEntry(e.Value)
		End Function

		''' <summary>
		''' Converts the numeric id with MachineToolBase.IdToKey; that key is what
		''' MachineTools.ItemByKey lookups in the enclosing class receive.
		''' </summary>
		Public Shared Function MachineIdToMachineSelectionEntry(ByVal lngMachineId As Integer) As MachineSelectionEntry
			Return New MachineSelectionEntry(MachineToolBase.IdToKey(lngMachineId))
		End Function
#End Region

	End Class

End Class
