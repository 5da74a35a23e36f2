' Represents one value of a session list, read from a single database row whose columns are
' matched by name against EFieldId. CreateFromDataRecord is the class's only factory: it fills
' each field through its private setter, trims text, and records whether the value was forced. The
' MEvDataValue and keyed-item overrides forward to these fields. MEvSessionValues can later toggle
' IsDefault, whose setter is visible within the assembly.
Option Explicit On
Option Strict On

Imports System.Data.OleDb
Imports Sfm800ToolsCommon.MEvConstants

Public Class MEvSessionValue
  Inherits MEvDataValue

#Region "Base Data Fields"

  ' -----------------------------------------------------------------------------------------------
  ' Base Data Fields  (in !Data record order)
  ' -----------------------------------------------------------------------------------------------

  Public Enum EFieldId
    ''' <summary>
    ''' Member names double as column names: CreateFromDataRecord parses each column name into this
    ''' enum ignoring case, and MEvSessionValues builds its WHERE clause from ListRecordId.ToString,
    ''' so renaming a member breaks that mapping.
    ''' </summary>
    RecordId
    ListRecordId
    ValueNumber
    Description
    SessionRoleId
    RRCLabel
    IsDefault
    HasData
    DataTypeId
    DataDescription
    IsFixed
  End Enum

#End Region   ' Base Data Fields

#Region "Basic Data Field Properties"

  ' -------------------------------------------------------------------------------------
  ' Basic Data Field Properties  (in !Data record order)
  ' -------------------------------------------------------------------------------------

#Region "DateDescription"

  ' DataDescription - Member Store
  Private m_strDataDescription As String = ""

  Friend Property DataDescription() As String
    Get
      Return m_strDataDescription
    End Get
    Private Set(ByVal value As String)
      ' Text fields are trimmed on the way in; for example, " Temp " is stored as "Temp", and
      ' Description and RRCLabel behave the same way.
      m_strDataDescription = value.Trim
    End Set
  End Property

#End Region   ' DateDescription

#Region "DataTypeId"

  ' DataTypeId - Member Store
  Private m_enmDataTypeId As EMEvValueDataTypeId = EMEvValueDataTypeId.Text

  ''' <summary>
  ''' Starts as Text, and a row whose DataTypeId is null or unreadable keeps that default.
  ''' </summary>
  Friend Property DataTypeId() As EMEvValueDataTypeId
    Get
      Return m_enmDataTypeId
    End Get
    Private Set(ByVal value As EMEvValueDataTypeId)
      m_enmDataTypeId = value
    End Set
  End Property

#End Region   ' DataTypeId

#Region "DataTypeName"

  ' DataTypeName
  Friend ReadOnly Property DataTypeName() As String
    Get
      ' The name is looked up from the current type id through ValueDataTypeName, so it follows
      ' any change to DataTypeId.
      Return ValueDataTypeName(DataTypeId)
    End Get
  End Property

#End Region   ' DataTypeName

#Region "HasData"

  ' HasData - Member Store
  Private m_blnHasData As Boolean = False

  Friend Property HasData() As Boolean
    Get
      Return m_blnHasData
    End Get
    Set(ByVal value As Boolean)
      ' Also writable within the assembly, unlike most of the other stored fields.
      m_blnHasData = value
    End Set
  End Property

#End Region   ' HasData

#Region "RRCLabel"

  ' RRCLabel - Member Store
  Private m_strRRCLabel As String = ""

  Friend Property RRCLabel() As String
    Get
      Return m_strRRCLabel
    End Get
    Private Set(ByVal value As String)
      m_strRRCLabel = value.Trim
    End Set
  End Property

#End Region   ' RRCLabel

#Region "SessionRoleId"

  ' SessionRoleId - Member Store
  Private m_enmSessionRoleId As EMEvSessionRoleId = EMEvSessionRoleId.Mark

  ''' <summary>
  ''' When the column is null the role stays Mark, the same role MEvSessionValues reports as its
  ''' default data value.
  ''' </summary>
  Friend Property SessionRoleId() As EMEvSessionRoleId
    Get
      Return m_enmSessionRoleId
    End Get
    Private Set(ByVal value As EMEvSessionRoleId)
      m_enmSessionRoleId = value
    End Set
  End Property

#End Region   ' SessionRoleId

#Region "IsDefault"

  ' IsDefault - Member Store
  Private m_blnIsDefault As Boolean = False

  ''' <summary>
  ''' Writable within the assembly so MEvSessionValues.DefaultValue can clear this flag on the other
  ''' values of a role and set it on the new default.
  ''' </summary>
  Friend Property IsDefault() As Boolean
    Get
      Return m_blnIsDefault
    End Get
    Set(ByVal value As Boolean)
      m_blnIsDefault = value
    End Set
  End Property

#End Region   ' IsDefault

  ' -----------------------------------------------------------------------------------------------
  ' Additional Property Sources (in alphabetical order)
  ' -----------------------------------------------------------------------------------------------

#Region "Parent"

  ' Parent - Member Store
  Private m_Parent As MEvSessionValues = Nothing

  Friend Property Parent As MEvSessionValues
    Get
      Return m_Parent
    End Get
    Private Set(ByVal value As MEvSessionValues)
      m_Parent = value
    End Set
  End Property

#End Region   ' Parent

#Region "RecordId"

  ' RecordId - Member Store
  Private m_intRecordId As Integer = 0

  Friend Property RecordId As Integer
    Get
      Return m_intRecordId
    End Get
    Private Set(ByVal value As Integer)
      m_intRecordId = value
    End Set
  End Property

#End Region   ' RecordId

#Region "Number"

  ' Number - Member Store
  Private m_intNumber As Integer = 0

  Friend Property Number As Integer
    Get
      Return m_intNumber
    End Get
    Private Set(ByVal value As Integer)
      m_intNumber = value
    End Set
  End Property

#End Region   ' Number

#Region "Description"

  ' Description - Member Store
  Private m_strDescription As String = ""

  Friend Property Description() As String
    Get
      Return m_strDescription
    End Get
    Private Set(ByVal value As String)
      m_strDescription = value.Trim
    End Set
  End Property

#End Region   ' Description

#Region "IsFixed"

  ' IsFixed - Member Store
  Private m_blnIsFixed As Boolean = False

  Friend Property IsFixed() As Boolean
    Get
      Return m_blnIsFixed
    End Get
    Private Set(ByVal value As Boolean)
      m_blnIsFixed = value
    End Set
  End Property

#End Region   ' IsFixed

#Region "IsForced"

  ' IsForced - Member Store
  Private m_blnIsForced As Boolean = False

  ''' <summary>
  ''' Comes only from the isForced argument of CreateFromDataRecord, never from a database column.
  ''' </summary>
  Friend Property IsForced() As Boolean
    Get
      Return m_blnIsForced
    End Get
    Private Set(ByVal value As Boolean)
      m_blnIsForced = value
    End Set
  End Property

#End Region   ' IsForced

#End Region   ' Basic Data Field Properties

#Region "MEvDataValue Implementations"

  ' -----------------------------------------------------------------------------------------------
  ' MEvDataValue Implementations
  ' -----------------------------------------------------------------------------------------------

#Region "DataValueDataDescription"

  ' DataValueDataDescription - Implementation
  Public Overrides ReadOnly Property DataValueDataDescription() As String
    Get
      ' Each MEvDataValue override forwards to the matching field property, so base-class
      ' consumers see the trimmed values, with defaults where columns were null.
      Return DataDescription()
    End Get
  End Property

#End Region   ' DataValueDataDescription 

#Region "DataValueDataTypeId"

  ' DataValueDataTypeId - Implementation
  Public Overrides ReadOnly Property DataValueDataTypeId() As EMEvValueDataTypeId
    Get
      Return DataTypeId()
    End Get
  End Property

#End Region   ' DataValueDataTypeId

#Region "DataValueDataTypeName"

  ' DataValueDataTypeName - Implementation
  Public Overrides ReadOnly Property DataValueDataTypeName() As String
    Get
      Return DataTypeName()
    End Get
  End Property

#End Region   ' DataValueDataTypeName

#Region "DataValueHasData"

  ' DataValueHasData - Implementation
  Public Overrides ReadOnly Property DataValueHasData() As Boolean
    Get
      Return HasData()
    End Get
  End Property

#End Region   ' DataValueHasData

#Region "DataValueRRCLabel"

  ' DataValueRRCLabel - Implementation
  Public Overrides ReadOnly Property DataValueRRCLabel() As String
    Get
      Return RRCLabel()
    End Get
  End Property

#End Region   ' DataValueRRCLabel

#End Region   '  MEvDataValue Implementations

#Region "KeyedItemMembers"

  ' ----------------------------------------------------------------------------------------------
  ' KeyedItem Members
  ' ----------------------------------------------------------------------------------------------

#Region "KeyedItemId"

  ' KeyedItemId - Implementation
  Public Overrides ReadOnly Property KeyedItemId() As Integer
    Get
      ' Keyed by the row's own RecordId; the list record id column is not kept.
      Return RecordId()
    End Get
  End Property

#End Region   ' KeyedItemId

#Region "KeyedItemType"

  ' KeyedItemType - Implementation
  Public Overrides ReadOnly Property KeyedItemType() As EKeyedItemType
    Get
      Return EKeyedItemType.MEvSessionValue
    End Get
  End Property

#End Region   ' KeyedItemType

#End Region   ' KeyedItemMembers

#Region "Constructors / Destructors"

  ' -------------------------------------------------------------------------------------
  ' Constructors / Destructors
  ' -------------------------------------------------------------------------------------

  Private Sub New()
    ' nothing to do
  End Sub

  Private Sub New(ByRef oParent As MEvSessionValues)
    Me.Parent = oParent
  End Sub

  Public Shared Function CreateFromDataRecord(ByVal oParent As MEvSessionValues, ByVal d As OleDbDataReader, ByVal isForced As Boolean) As MEvSessionValue
    ' A Nothing reader returns Nothing before anything is built.
    If d Is Nothing Then
      Return Nothing
    End If

    Try
      Dim oSessionValue As New MEvSessionValue(oParent)
      ' Set before the columns are read, so it holds even if every column fails to parse.
      oSessionValue.IsForced = isForced

      Dim iDataRecordField As Integer
      For iDataRecordField = 0 To d.FieldCount - 1
        ' Null columns are skipped, so the matching property keeps its initial value, for example
        ' 0 for RecordId and False for HasData.
        If d.IsDBNull(iDataRecordField) Then
          ' ignore null values
        Else
          Dim fieldName As String = d.GetName(iDataRecordField)
          Dim enmField As EFieldId
          Try
            ' Parsing ignores case, so a column named recordid maps to RecordId; a column with no
            ' matching member makes Parse throw, and the inner Catch reports that to the debug
            ' output before moving to the next column.
            enmField = CType([Enum].Parse(GetType(EFieldId), fieldName, True), EFieldId)
            Select Case enmField
              Case EFieldId.RecordId
                oSessionValue.RecordId = d.GetInt32(iDataRecordField)
              Case EFieldId.ListRecordId
                ' member of parent, no need to validate, but can't use case as field name is used by query.
              Case EFieldId.ValueNumber
                oSessionValue.Number = d.GetInt32(iDataRecordField)
              Case EFieldId.Description
                oSessionValue.Description = d.GetString(iDataRecordField)
              Case EFieldId.SessionRoleId
                ' The stored integer becomes the role that MEvSessionValues uses to index its
                ' per-role default array.
                oSessionValue.SessionRoleId = CType(d.GetInt32(iDataRecordField), EMEvSessionRoleId)
              Case EFieldId.RRCLabel
                oSessionValue.RRCLabel = d.GetString(iDataRecordField)
              Case EFieldId.IsDefault
                ' MEvSessionValues.Refresh reads this flag to detect a second default for the same
                ' role.
                oSessionValue.IsDefault = d.GetBoolean(iDataRecordField)
              Case EFieldId.HasData
                oSessionValue.HasData = d.GetBoolean(iDataRecordField)
              Case EFieldId.DataTypeId
                oSessionValue.DataTypeId = CType(d.GetInt32(iDataRecordField), EMEvValueDataTypeId)
              Case EFieldId.DataDescription
                oSessionValue.DataDescription = d.GetString(iDataRecordField)
              Case EFieldId.IsFixed
                oSessionValue.IsFixed = d.GetBoolean(iDataRecordField)
            End Select
          Catch ex As Exception
            ' A column whose type does not fit its typed getter, such as a non-integer
            ' ValueNumber, also lands here; that field keeps its default and the rest of the row
            ' is still read.
            Debug.Print("Field: " & fieldName & ": " & ex.Message)
          End Try
        End If
      Next

      ' The value is returned even if some columns were skipped or failed, carrying defaults for
      ' those fields.
      Return oSessionValue

    Catch ex As Exception
      ' Any other failure is shown to the user, and the method returns Nothing for that row.
      MsgBox(ex.ToString)
      Return Nothing
    End Try
  End Function

#End Region   ' Constructors / Destructors

End Class
