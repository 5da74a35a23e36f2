' Represents one recorded event with its name, time, value role, identifier name and version,
' description and two data payloads, and converts it to and from LINQ to XML elements. Outside
' code gets items only through Create or FromXML, and every setter is private, so an item does not
' change once built. ToXML writes scalar fields as attributes and the two payloads as child
' elements carrying a type name and a text value. FromXML reads that shape back into a
' default-constructed item and returns Nothing at the first attribute or child it cannot recognise
' or parse. IsOtherLater and IsLater order items by EventTime, with Nothing placed before every
' item.
Option Explicit On
Option Strict On

Public Class HistoryItem
    Private m_EventName As String = ""
    ''' <summary>
    ''' This defaults to the moment of construction, and FromXML keeps that default when the element
    ''' has no EventTime attribute.
    ''' </summary>
    Private m_EventTime As Date = Now
    Private m_ItemData As Object = Nothing
    Private m_IdentifierName As String = ""
    Private m_IdentifierVersion As Long = 0
    Private m_ValueData As Object = Nothing
    Private m_strValueDescription As String = ""
    ''' <summary>
    ''' The value starts as -1 cast to the enumeration and stays that way until a constructor
    ''' argument or a ValueRoleId attribute sets it.
    ''' </summary>
    Private _valueRoleId As Sfm800ToolsCommon.MEvConstants.EMEvValueRoleId = CType(-1, Sfm800ToolsCommon.MEvConstants.EMEvValueRoleId)

    ''' <summary>
    ''' Only FromXML uses this constructor; it starts from the field defaults and overwrites them
    ''' from the XML.
    ''' </summary>
    Private Sub New()
        ' Utility constructor
    End Sub
    Private Sub New(ByVal strEventName As String, _
                        ByVal dtmEventTime As Date, _
                        ByVal enmValueRoleId As Sfm800ToolsCommon.MEvConstants.EMEvValueRoleId, _
                        ByVal itemData As Object, _
                        ByVal strIdentifier As String, _
                        ByVal lngVersion As Long, _
                        ByVal strValueDescription As String, _
                        ByVal valueData As Object)
        ' Only a zero-length argument is rejected, and the name stored is the trimmed argument. A
        ' null argument throws at Trim before the length check runs.
        EventName = strEventName.Trim()
        If (strEventName.Length = 0) Then Throw New Exception("Invalid value: EventName is empty")
        ValueRoleId = enmValueRoleId
        EventTime = dtmEventTime
        Me.ItemData = itemData
        IdentifierName = strIdentifier
        IdentifierVersion = lngVersion
        ValueDescription = strValueDescription
        Me.ValueData = valueData
    End Sub
    Public Property ValueRoleId As Sfm800ToolsCommon.MEvConstants.EMEvValueRoleId
        Get
            Return _valueRoleId
        End Get
        Private Set(Value As Sfm800ToolsCommon.MEvConstants.EMEvValueRoleId)
            _valueRoleId = Value
        End Set
    End Property
    Public Property ItemData As Object
        Get
            Return m_ItemData
        End Get
        Private Set(ByVal value As Object)
            m_ItemData = value
        End Set
    End Property
    Public Property ValueDescription As String
        Get
            Return m_strValueDescription
        End Get
        Private Set(ByVal value As String)
            m_strValueDescription = value
        End Set
    End Property
    Public Property IdentifierName As String
        Get
            Return m_IdentifierName
        End Get
        Private Set(ByVal value As String)
            m_IdentifierName = value
        End Set
    End Property
    Public Property IdentifierVersion As Long
        Get
            Return m_IdentifierVersion
        End Get
        Private Set(ByVal value As Long)
            m_IdentifierVersion = value
        End Set
    End Property
    Public Property EventName As String
        Get
            Return m_EventName
        End Get
        Private Set(ByVal value As String)
            m_EventName = value
        End Set
    End Property
    Public Property EventTime As Date
        Get
            Return m_EventTime
        End Get
        Private Set(ByVal value As Date)
            m_EventTime = value
        End Set
    End Property
    Public Property ValueData As Object
        Get
            Return m_ValueData
        End Get
        Private Set(ByVal value As Object)
            m_ValueData = value
        End Set
    End Property

    ''' <summary>
    ''' This is the public way to build an item from values. It passes everything straight to the
    ''' private constructor, so that constructor's event-name check applies.
    ''' </summary>
    Public Shared Function Create(ByVal strEventName As String, _
                        ByVal dtmEventTime As Date, _
                        ByVal enmValueRoleId As Sfm800ToolsCommon.MEvConstants.EMEvValueRoleId, _
                        ByVal itemData As Object, _
                        ByVal strIdentifier As String, _
                        ByVal lngVersion As Long, _
                        ByVal strValueDescription As String, _
                        ByVal valueData As Object) As HistoryItem
        Return New HistoryItem(strEventName, dtmEventTime, enmValueRoleId, itemData, strIdentifier, lngVersion, strValueDescription, valueData)
    End Function

    ''' <summary>
    ''' Returns True when other has a strictly later EventTime than this item.
    ''' </summary>
    Public Function IsLater(other As HistoryItem) As Boolean
        Return HistoryItem.IsOtherLater(Me, other)
    End Function

    ''' <summary>
    ''' For example, this at 10:00:00 and other at 10:00:05 gives True. Equal times give False, and
    ''' so does a Nothing other.
    ''' </summary>
    Public Shared Function IsOtherLater(ByVal this As HistoryItem, ByVal other As HistoryItem) As Boolean
        If (this Is Nothing) Then
            If (other Is Nothing) Then
                ' Only equality here
                Return False
            End If
            ' Null is never later
            Return True
        End If
        If (other Is Nothing) Then
            ' Null is never later
            Return False
        End If
        Return this.EventTime < other.EventTime
    End Function

    ' Private enumerations
    Private Enum EValueId
        EventName = 0
        EventTime = 1
        ValueRoleId = 2
        ValueRoleName = 3
        ItemData = 4
        IdentifierText = 5
        IdentifierVersion = 6
        ValueDescription = 7
        ValueData = 8
    End Enum
    Private Enum EDataTypeId
        Empty = 0
        [Double] = 1
        [Integer] = 2
        [String] = 3
    End Enum
    Private Enum EDataAttributeId
        TypeId = 0
        Value = 1
    End Enum
    ' For persistence of History Items
    Private Const HistoryItemTag As String = "HistoryItem"
    ''' <summary>
    ''' Applies one attribute to this item by matching its name, ignoring case, against the EValueId
    ''' names. It returns False for unknown names, for ItemData or ValueData written as attributes,
    ''' and for values that do not parse, and FromXML then rejects the whole element.
    ''' </summary>
    Private Function EvaluateAttribute(ByVal a As System.Xml.Linq.XAttribute) As Boolean
        Try
            For Each vid As EValueId In System.Enum.GetValues(GetType(EValueId))
                If (vid.ToString().Equals(a.Name.ToString(), StringComparison.CurrentCultureIgnoreCase)) Then
                    Dim iTmp As Integer = 0
                    Select Case vid
                        Case EValueId.EventName
                            ' The value is taken as written, with no trimming and no empty check,
                            ' unlike in the constructor.
                            EventName = a.Value
                            Return True
                        Case EValueId.EventTime
                            Dim dTime As DateTime = Date.MinValue
                            ' TryParse reads with the current culture. It has to accept the form
                            ' MakeAttribute writes, in which each '/' has been replaced by the
                            ' current culture's date separator.
                            If DateTime.TryParse(a.Value, dTime) Then
                                EventTime = dTime
                                Return True
                            End If
                        Case EValueId.IdentifierText
                            IdentifierName = a.Value
                            Return True
                        Case EValueId.IdentifierVersion
                            ' The text is parsed as a 32-bit value even though IdentifierVersion
                            ' is a Long. A version outside the Int32 range therefore fails this
                            ' attribute, and with it the whole element.
                            Dim lngTmp As Integer = 0
                            If System.Int32.TryParse(a.Value, lngTmp) Then
                                IdentifierVersion = lngTmp
                                Return True
                            End If
                        Case EValueId.ValueDescription
                            ValueDescription = a.Value
                            Return True
                        Case EValueId.ValueRoleId
                            Dim iValueRoleId As Integer = 0
                            ' The number is accepted only if it is a defined member of
                            ' EMEvValueRoleId; any other number fails the attribute.
                            If System.Int32.TryParse(a.Value, iValueRoleId) Then
                                If (System.Enum.IsDefined(GetType(Sfm800ToolsCommon.MEvConstants.EMEvValueRoleId), iValueRoleId)) Then
                                    ValueRoleId = CType(iValueRoleId, Sfm800ToolsCommon.MEvConstants.EMEvValueRoleId)
                                    Return True
                                End If
                            End If
                        ' ValueRoleName repeats the role that ValueRoleId already carries, so it
                        ' is accepted without being read.
                        Case EValueId.ValueRoleName
                            Return True
                        Case Else
                            Return False
                    End Select
                    ' Reached when a recognised field's value fails to parse.
                    Return False
                End If
            Next
        Catch ex As Exception
            Return False
        End Try
        ' Reached when the attribute name matches no EValueId member.
        Return False
    End Function
    ''' <summary>
    ''' Only ItemData and ValueData are valid child elements, and each must pass ParseDataDetails.
    ''' Any other name, or a payload that fails to parse, leads to a False return.
    ''' </summary>
    Private Function EvaluateChildElement(ByVal e As System.Xml.Linq.XElement) As Boolean
        Try
            For Each vid As EValueId In System.Enum.GetValues(GetType(EValueId))
                If (vid.ToString().Equals(e.Name.ToString(), StringComparison.CurrentCultureIgnoreCase)) Then
                    Dim iTmp As Integer = 0
                    Select Case vid
                        Case EValueId.ItemData
                            Dim oData As Object = Nothing
                            If (Me.ParseDataDetails(e, oData)) Then
                                Me.ItemData = oData
                                Return True
                            End If
                        Case EValueId.ValueData
                            Dim oData As Object = Nothing
                            If (Me.ParseDataDetails(e, oData)) Then
                                Me.ValueData = oData
                                Return True
                            End If
                        Case Else
                            Return False
                    End Select
                End If
            Next
        Catch ex As Exception
            Return False
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Only an element named HistoryItem is accepted, ignoring case. A missing attribute or child
    ''' leaves its default, so EventTime becomes the time of parsing and EventName stays empty. One
    ''' bad attribute or child makes the whole result Nothing.
    ''' </summary>
    Public Shared Function FromXML(ByVal e As System.Xml.Linq.XElement) As HistoryItem
        If (Not e.Name.ToString().Equals(HistoryItemTag, StringComparison.CurrentCultureIgnoreCase)) Then
            Return Nothing
        End If
        Dim oRes As New HistoryItem
        ' Check attributes
        For Each a As System.Xml.Linq.XAttribute In e.Attributes
            If (Not oRes.EvaluateAttribute(a)) Then Return Nothing
        Next
        ' Check child elements
        For Each childElement As System.Xml.Linq.XElement In e.Elements
            If (Not oRes.EvaluateChildElement(childElement)) Then Return Nothing
        Next
        Return oRes
    End Function

    ''' <summary>
    ''' EValueId is walked in numeric order, so the attributes appear as EventName, EventTime,
    ''' ValueRoleId, ValueRoleName, IdentifierText, IdentifierVersion, ValueDescription, with
    ''' ItemData and ValueData as children. Any field that MakeAttribute or MakeChildElement skips
    ''' is simply left out.
    ''' </summary>
    Public Function ToXML() As System.Xml.Linq.XElement
        Dim oRes As New System.Xml.Linq.XElement(HistoryItemTag)
        Dim xSub As System.Xml.Linq.XElement
        Dim xA As System.Xml.Linq.XAttribute
        For Each v As EValueId In System.Enum.GetValues(GetType(EValueId))
            Select Case v
                Case EValueId.ItemData, EValueId.ValueData
                    xSub = Me.MakeChildElement(v)
                    If (Not xSub Is Nothing) Then
                        oRes.Add(xSub)
                    End If
                Case Else ' Default
                    xA = Me.MakeAttribute(v)
                    If (Not xA Is Nothing) Then
                        oRes.Add(xA)
                    End If
            End Select
        Next
        Return oRes
    End Function
    ''' <summary>
    ''' Returns Nothing when the field's text is empty or whitespace only, so blank names and
    ''' descriptions are not written. IdentifierVersion always has text, so a version of 0 is still
    ''' written as "0".
    ''' </summary>
    Private Function MakeAttribute(ByVal vid As EValueId) As System.Xml.Linq.XAttribute
        Dim strAttrName As String = vid.ToString()
        Dim strValue As String = ""
        Select Case vid
            Case EValueId.EventName
                strValue = Me.EventName
            Case EValueId.EventTime
                ' Time is kept only to the second: 10:15:30.750 is written as 10:15:30, so
                ' fractional seconds are lost in a round trip through FromXML.
                strValue = Me.EventTime.ToString("yyyy/MM/dd HH:mm:ss")
            Case EValueId.IdentifierText
                strValue = Me.IdentifierName
            Case EValueId.IdentifierVersion
                strValue = Me.IdentifierVersion.ToString()
            Case EValueId.ValueDescription
                strValue = Me.ValueDescription
            Case EValueId.ValueRoleId
                ' Format "D" writes the role's underlying number, which EvaluateAttribute reads
                ' back. For example, a member with value 3 is written as "3".
                strValue = Me.ValueRoleId.ToString("D")
            Case EValueId.ValueRoleName
                ' This writes the member name, or the number when the value has no name.
                strValue = Me.ValueRoleId.ToString()
            Case Else ' Case EValueId.ItemData, EValueId.ValueData
                Return Nothing
        End Select
        If (strValue.Trim().Length > 0) Then Return New System.Xml.Linq.XAttribute(strAttrName, strValue)
        Return Nothing
    End Function
    ''' <summary>
    ''' Builds the ItemData or ValueData child. For example, ItemData holding the Integer 42 becomes
    ''' an ItemData element with TypeId Integer and Value 42. A payload that is Nothing, or of an
    ''' unsupported type, produces no element.
    ''' </summary>
    Private Function MakeChildElement(ByVal vid As EValueId) As System.Xml.Linq.XElement
        Dim res As Boolean = False

        Dim dataTypeId As EDataTypeId = EDataTypeId.Empty
        Dim dataValue As String = ""
        Select Case vid
            Case EValueId.ItemData
                res = Me.GetDataDetails(Me.ItemData, dataTypeId, dataValue)
            Case EValueId.ValueData
                res = Me.GetDataDetails(Me.ValueData, dataTypeId, dataValue)
            Case Else
                ' Nothing to do.
        End Select
        If (res) Then
            Dim oElem As New System.Xml.Linq.XElement(vid.ToString)
            ' Attributes are added in EDataAttributeId order, TypeId first and then Value.
            For Each atrId As EDataAttributeId In System.Enum.GetValues(GetType(EDataAttributeId))
                Dim oAttr As System.Xml.Linq.XAttribute = Nothing
                Select Case atrId
                    Case EDataAttributeId.TypeId
                        oAttr = New System.Xml.Linq.XAttribute(atrId.ToString(), dataTypeId.ToString())
                    Case EDataAttributeId.Value
                        oAttr = New System.Xml.Linq.XAttribute(atrId.ToString(), dataValue)
                    Case Else
                        oAttr = Nothing
                End Select
                If (Not oAttr Is Nothing) Then
                    oElem.Add(oAttr)
                End If
            Next
            Return oElem
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' A payload is sorted into one of three storable types: Int32, Double or String. Any other
    ''' type, such as a Long or a Date, returns False and is left out of the XML, so it comes back
    ''' as Nothing after FromXML. An empty String still counts and is written with an empty Value.
    ''' </summary>
    Private Function GetDataDetails(ByVal dataObject As Object, ByRef dataTypeId As EDataTypeId, ByRef dataValue As String) As Boolean
        If (dataObject Is Nothing) Then
            Return False
        ElseIf (TypeOf dataObject Is Integer) Then
            dataTypeId = EDataTypeId.[Integer]
            dataValue = CType(dataObject, Integer).ToString()
            Return True
        ElseIf (TypeOf dataObject Is [Double]) Then
            dataTypeId = EDataTypeId.[Double]
            ' Uses the round-trip format with the current culture, and ParseDataDetails also reads
            ' with the current culture.
            dataValue = CType(dataObject, [Double]).ToString("R")
            Return True
        ElseIf (TypeOf dataObject Is String) Then
            dataTypeId = EDataTypeId.String
            dataValue = CType(dataObject, String)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' The outer loop handles TypeId before Value, so the type is known before the value is read,
    ''' whatever order the attributes have in the XML.
    ''' </summary>
    Private Function ParseDataDetails(ByVal e As System.Xml.Linq.XElement, ByRef dataObject As Object) As Boolean
        Try
            ' Check and set attributes
            Dim dataTypeId As EDataTypeId = EDataTypeId.Empty
            Dim iTmp As Integer = 0
            Dim rTmp As Double = 0
            For Each atrId As EDataAttributeId In System.Enum.GetValues(GetType(EDataAttributeId))
                For Each a As System.Xml.Linq.XAttribute In e.Attributes()
                    If a.Name.ToString().Equals(atrId.ToString(), StringComparison.CurrentCultureIgnoreCase) Then
                        Select Case atrId
                            Case EDataAttributeId.TypeId
                                ' IsDefined compares names case-sensitively, so "Integer" is
                                ' accepted, while "integer" or a numeric "2" leaves the type as
                                ' Empty. Exit For then stops scanning the attributes for TypeId.
                                If (System.Enum.IsDefined(GetType(EDataTypeId), a.Value)) Then
                                    dataTypeId = CType(System.Enum.Parse(GetType(EDataTypeId), a.Value), EDataTypeId)
                                End If
                                Exit For
                            Case EDataAttributeId.Value
                                ' When the type is Empty, no case matches and the value is
                                ' ignored. That case, and a value that fails its numeric parse,
                                ' both end at the False return.
                                Select Case dataTypeId
                                    Case EDataTypeId.String
                                        dataObject = a.Value
                                        Return True
                                    Case EDataTypeId.Integer
                                        If (Integer.TryParse(a.Value, iTmp)) Then
                                            dataObject = iTmp
                                            Return True
                                        End If
                                    Case EDataTypeId.Double
                                        ' Text written under one culture may not parse under
                                        ' another. When that happens, FromXML returns Nothing for
                                        ' the whole item.
                                        If (Double.TryParse(a.Value, rTmp)) Then
                                            dataObject = rTmp
                                            Return True
                                        End If
                                End Select
                            Case Else
                                ' Ignore this attribute
                        End Select
                    End If
                Next
            Next
        Catch ex As Exception
            ' Nothing
        End Try
        ' Reached when no Value attribute produced a payload, or when an exception was swallowed
        ' above.
        Return False
    End Function
End Class
