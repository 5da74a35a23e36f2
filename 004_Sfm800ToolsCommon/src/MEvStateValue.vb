' Holds the fields of one state value, filled once through the public constructor, and exposes
' them to MEvDataValue callers through the DataValue overrides. Every database field has a private
' setter, so after construction only Parent and StandardMissingValueRule can change.
' MEvStateValues.AddValue builds each instance and passes itself as the parent. Its DefaultValue
' setter is what normally writes StandardMissingValueRule.
Option Explicit On
Option Strict On

Imports Sfm800DbStructure

''' <summary>
''' A class for representing values associated with a state or event.
''' </summary>
Public Class MEvStateValue : Inherits MEvDataValue

    ''' <summary>
    ''' The private parameterless constructor keeps callers on the full constructor, so every field
    ''' gets a value.
    ''' </summary>
    Private Sub New()
        'private constructor.
    End Sub

    ''' <summary>
    ''' Description, label and data description are trimmed by their setters, so each must not be
    ''' Nothing or Trim throws a NullReferenceException. MEvStateValues.Refresh keeps this rule by
    ''' passing "" when a column is DBNull.
    ''' </summary>
    Public Sub New(ByVal oParent As MEvStateValues, _
        ByVal intRecordId As Integer, ByVal intNumber As Integer, _
        ByVal strLabel As String, ByVal strDescription As String, _
        ByVal blnHasData As Boolean, ByVal enmDataTypeId As EMEvValueDataTypeId, _
        ByVal strDataDescription As String, _
        ByVal blnIsFixed As Boolean, ByVal blnIsForced As Boolean)

        Parent = oParent
        RecordId = intRecordId
        Number = intNumber
        RRCLabel = strLabel
        Description = strDescription
        HasData = blnHasData
        DataTypeId = enmDataTypeId
        DataDescription = strDataDescription
        IsFixed = blnIsFixed
        IsForced = blnIsForced

    End Sub   'New

    ''' <summary>
    ''' These overrides only forward to the Friend database properties. Code that sees an
    ''' MEvDataValue gets the same values without access to the Friend members.
    ''' </summary>
    Public Overrides ReadOnly Property DataValueDataDescription As String
        Get
            Return DataDescription
        End Get
    End Property

    Public Overrides ReadOnly Property DataValueDataTypeId As EMEvValueDataTypeId
        Get
            Return DataTypeId
        End Get
    End Property

    Public Overrides ReadOnly Property DataValueDataTypeName As String
        Get
            Return DataTypeName
        End Get
    End Property

    Public Overrides ReadOnly Property DataValueHasData As Boolean
        Get
            Return HasData
        End Get
    End Property

    Public Overrides ReadOnly Property DataValueRRCLabel As String
        Get
            Return RRCLabel
        End Get
    End Property

    ''' <summary>
    ''' The keyed id is the database RecordId, not Number. Two values with the same Number but
    ''' different records therefore stay distinct.
    ''' </summary>
    Public Overrides ReadOnly Property KeyedItemId As Integer
        Get
            Return RecordId
        End Get
    End Property

    Public Overrides ReadOnly Property KeyedItemType As KeyedItem.EKeyedItemType
        Get
            Return KeyedItem.EKeyedItemType.MEvStateValue
        End Get
    End Property

#Region "Database Fields"

    'The description of the values data.
    Private m_strDataDescription As String = ""
    Friend Property DataDescription As String
        Get
            Return m_strDataDescription
        End Get
        Private Set(ByVal value As String)
            ' Trimming here means "  Idle " is stored and returned as "Idle".
            m_strDataDescription = value.Trim
        End Set
    End Property   'DataDescription

    'The type of values data.
    Private m_enmDataTypeId As EMEvValueDataTypeId = EMEvValueDataTypeId.Text
    ''' <summary>
    ''' Text is only the value an instance made by the private constructor would keep. The public
    ''' constructor always overwrites it.
    ''' </summary>
    Friend Property DataTypeId As EMEvValueDataTypeId
        Get
            Return m_enmDataTypeId
        End Get
        Private Set(ByVal value As EMEvValueDataTypeId)
            m_enmDataTypeId = value
        End Set
    End Property   'DataTypeId

    ''' <summary>
    ''' Gets the type of data as a string.
    ''' </summary>
    ''' <value>The TypeName of the DataType field.</value>
    Friend ReadOnly Property DataTypeName As String
        Get
            ' The name is worked out from DataTypeId on every read and is not stored. It cannot
            ' drift from the type id.
            Return ValueDataTypeName(DataTypeId)
        End Get
    End Property   'DataTypeName

    'Does this value have data.
    Private m_blnHasData As Boolean = False
    Friend Property HasData As Boolean
        Get
            Return m_blnHasData
        End Get
        Private Set(ByVal value As Boolean)
            m_blnHasData = value
        End Set
    End Property   'HasData

    'The RRC label for the value.
    Private m_strRRCLabel As String = ""
    Friend Property RRCLabel As String
        Get
            Return m_strRRCLabel
        End Get
        Private Set(ByVal value As String)
            m_strRRCLabel = value.Trim
        End Set
    End Property   'RRCLabel

    'The record Id.
    Private m_intRecordId As Integer = 0
    Friend Property RecordId As Integer
        Get
            Return m_intRecordId
        End Get
        Private Set(ByVal value As Integer)
            m_intRecordId = value
        End Set
    End Property   'RecordId

#End Region   'Database Fields

#Region "Cyclometer"

    'Can't have a private variable of a private enumeration in Cyclometer Windows Form 
    'so the busines logic is in this class since others needs to access this indirectly.
    Private m_StandardMissingValueRule As Cht7DayDataCategory.EStandardMissingValueRule = Cht7DayDataCategory.EStandardMissingValueRule.NotStandardValue
    ''' <summary>
    ''' This is the one database-independent property that Friend code may set. When
    ''' MEvStateValues.DefaultValue is assigned, the setter first marks every sibling
    ''' NotStandardValue and then marks only the new default IsStandardValue. Assigning Nothing
    ''' leaves all of them NotStandardValue.
    ''' </summary>
    Friend Property StandardMissingValueRule As Cht7DayDataCategory.EStandardMissingValueRule
        Get
            Return m_StandardMissingValueRule
        End Get
        Set(ByVal value As Cht7DayDataCategory.EStandardMissingValueRule)
            m_StandardMissingValueRule = value
        End Set
    End Property   'StandardMissingValueRule

#End Region

    Private m_Parent As MEvStateValues = Nothing
    ''' <summary>
    ''' The parent has a Friend setter, unlike the database fields. It is set by the constructor to
    ''' the MEvStateValues that created the value.
    ''' </summary>
    Friend Property Parent As MEvStateValues
        Get
            Return m_Parent
        End Get
        Set(ByVal value As MEvStateValues)
            m_Parent = value
        End Set
    End Property   'Parent

    Private m_intNumber As Integer = 0
    Friend Property Number As Integer
        Get
            Return m_intNumber
        End Get
        Private Set(ByVal value As Integer)
            m_intNumber = value
        End Set
    End Property   'Number

    Private m_strDescription As String = ""
    Friend Property Description As String
        Get
            Return m_strDescription
        End Get
        Private Set(ByVal value As String)
            m_strDescription = value.Trim
        End Set
    End Property   'Description

    Private m_blnIsFixed As Boolean = False
    Friend Property IsFixed As Boolean
        Get
            Return m_blnIsFixed
        End Get
        Private Set(ByVal value As Boolean)
            m_blnIsFixed = value
        End Set
    End Property   'IsFixed

    Private m_blnIsForced As Boolean = False
    Friend Property IsForced As Boolean
        Get
            Return m_blnIsForced
        End Get
        Private Set(ByVal value As Boolean)
            m_blnIsForced = value
        End Set
    End Property   'IsForced

End Class   'MEvStateValue
