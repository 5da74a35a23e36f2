Option Explicit On
Option Strict On

Imports Sfm800DbStructure

''' <summary>
''' A class for working with the values associated with a state.
''' </summary>
Public Class MEvStateValues : Inherits MEvValueCollection

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Creates a new MEvStateValues.
    ''' </summary>
    ''' <param name="oParent">The MEvStateList the values belong to.</param>
    ''' <remarks>Use this constructor.</remarks>
    Friend Sub New(ByRef oParent As MEvStateList)
        Parent = oParent
    End Sub   'New

    'Database table and fields.
    Private Const m_meevscTableName As String = "ME2StateValue"
    Private Const m_meevscRecordIdField As String = "RecordId"
    Private Const m_meevscListRecordIdField As String = "ListRecordId"
    Private Const m_meevscValueNumberField As String = "ValueNumber"
    Private Const m_meevscDescriptionField As String = "Description"
    Private Const m_meevscRRCLabelField As String = "RRCLabel"
    Private Const m_meevscIsDefaultField As String = "IsDefault"
    Private Const m_meevscHasDataField As String = "HasData"
    Private Const m_meevscDataTypeIdField As String = "DataTypeId"
    Private Const m_meevscDataDescriptionField As String = "DataDescription"
    Private Const m_meevscIsFixedField As String = "IsFixed"

#Region "State List Records (ME2StateList)"

    Private m_Parent As MEvStateList = Nothing
    Friend Property Parent As MEvStateList
        Get
            ' Never returns Nothing. With no parent set, it creates an object with
            ' MEvStateList.MakeUninitialized and keeps it for later calls.
            If m_Parent Is Nothing Then m_Parent = MEvStateList.MakeUninitialized
            Return m_Parent
        End Get
        Set(ByVal value As MEvStateList)
            m_Parent = value
        End Set
    End Property   'Parent

#End Region   'State List

#Region "Default Value (IsDefault)"

    Private m_DefaultValue As MEvStateValue = Nothing
    ''' <summary>
    ''' Set before the query runs, and cleared again if that load fails. ClearAll does not reset
    ''' it.
    ''' </summary>
    Private IsRefreshed As Boolean = False

    Public Overrides ReadOnly Property DataValueDefaultValue As MEvDataValue
        Get
            Return DefaultValue
        End Get
    End Property

    Public Property DefaultValue() As MEvStateValue
        Get
            ' Reading the default triggers the load. Setting it does not.
            Refresh()
            Return m_DefaultValue
        End Get
        Set(ByVal oValue As MEvStateValue)
            ' Every value is reset first and then only the new default is marked. This keeps at
            ' most one IsStandardValue in the collection; setting Nothing leaves none marked.
            For Each oV As MEvDataValue In Me
                Dim oSV As MEvStateValue = TryCast(oV, MEvStateValue)
                If Not oSV Is Nothing Then
                    oSV.StandardMissingValueRule = Cht7DayDataCategory.EStandardMissingValueRule.NotStandardValue
                End If
            Next
            If Not oValue Is Nothing Then
                oValue.StandardMissingValueRule = Cht7DayDataCategory.EStandardMissingValueRule.IsStandardValue
            End If
            m_DefaultValue = oValue
        End Set
    End Property   'DefaultValue

    ''' <summary>
    ''' True when more than one row has IsDefault set. The last such row read still becomes
    ''' DefaultValue.
    ''' </summary>
    Private m_blnRefreshError As Boolean

#End Region   'Default Value (IsDefault)

#Region "State Values (ME2StateValue)"

    'Item dictionaries based on key values.
    Private m_DictionaryByKey As New Dictionary(Of String, MEvStateValue)
    Private m_DictionaryByLabel As New Dictionary(Of String, MEvStateValue)

    Public Overrides Function DataValueItemByLabel(ByVal strLabel As String) As MEvDataValue
        Return ItemByLabel(strLabel)
    End Function   'DataValueItemByLabel

    ''' <summary>
    ''' Refreshes the MEvStateValue collection by reading all the state values
    ''' associated with the MEvStateList.
    ''' </summary>
    Public Overrides Sub Refresh()

        If IsRefreshed Then Exit Sub
        IsRefreshed = True
        ClearAll()

        Try
        Using cn As New OleDb.OleDbConnection(Common.DbConfig.ConnectionString)
            cn.Open()

            Using cmd As OleDb.OleDbCommand = cn.CreateCommand

                ' Filters on the parent's RecordId, so only this list's values are loaded.
                cmd.CommandText = "SELECT * FROM " & Common.SQLDelimit(TableName) & _
                " WHERE " & Common.SQLDelimit(m_meevscListRecordIdField) & " = " & _
                CStr(Parent.RecordId)

                Using reader As OleDb.OleDbDataReader = cmd.ExecuteReader

                    'Values.
                    Dim intRecordId As Integer
                    Dim intNumber As Integer
                    Dim strDescription As String
                    Dim strRRCLabel As String
                    Dim blnIsDefault As Boolean
                    Dim blnHasData As Boolean
                    Dim enmDataTypeId As EMEvValueDataTypeId
                    Dim strDataDescription As String
                    Dim blnIsFixed As Boolean

                    While reader.Read
                        intRecordId = 0
                        intNumber = 0
                        strDescription = ""
                        strRRCLabel = ""
                        blnIsDefault = False
                        blnHasData = False
                        enmDataTypeId = EMEvValueDataTypeId.Text
                        strDataDescription = ""
                        blnIsFixed = False

                        For intIndex = 0 To reader.FieldCount - 1
                            Dim blnIsDbNull As Boolean = reader.IsDBNull(intIndex)
                            Select Case reader.GetName(intIndex)
                                ' RecordId, ValueNumber and IsDefault are read without a DBNull
                                ' check, so a null in any of them throws InvalidCastException.
                                Case m_meevscRecordIdField : intRecordId = CInt(reader.Item(intIndex))
                                Case m_meevscValueNumberField : intNumber = CInt(reader.Item(intIndex))
                                Case m_meevscDescriptionField : If Not blnIsDbNull Then strDescription = CStr(reader.Item(intIndex))
                                Case m_meevscRRCLabelField : If Not blnIsDbNull Then strRRCLabel = CStr(reader.Item(intIndex))
                                Case m_meevscIsDefaultField : blnIsDefault = CBool(reader.Item(intIndex))
                                Case m_meevscHasDataField : If Not blnIsDbNull Then blnHasData = CBool(reader.Item(intIndex))
                                ' The stored number is cast to the enum without a range check, so
                                ' an undefined number is kept as is.
                                Case m_meevscDataTypeIdField : If Not blnIsDbNull Then enmDataTypeId = CType(reader.Item(intIndex), EMEvValueDataTypeId)
                                Case m_meevscDataDescriptionField : If Not blnIsDbNull Then strDataDescription = CStr(reader.Item(intIndex))
                                Case m_meevscIsFixedField : If Not blnIsDbNull Then blnIsFixed = CBool(reader.Item(intIndex))
                            End Select
                        Next

                        ' Must run before AddValue, which sets m_DefaultValue for a default row.
                        ' Run afterwards, the first default row would flag itself.
                        If blnIsDefault AndAlso Not m_DefaultValue Is Nothing Then
                            m_blnRefreshError = True
                        End If

                        ' Values read from the table are never forced.
                        AddValue(intRecordId, intNumber, strRRCLabel, strDescription, _
                            blnIsDefault, blnHasData, enmDataTypeId, strDataDescription, blnIsFixed, False)

                    End While
                End Using
            End Using
        End Using
        Catch
            IsRefreshed = False
            Throw
        End Try

    End Sub   'Refresh

    Friend ReadOnly Property TableName As String
        Get
            Return m_meevscTableName
        End Get
    End Property

    ''' <summary>
    ''' Adds and initializes a new MEvStateValue to the collection.
    ''' </summary>
    ''' <param name="intNumber">The value's Number value.</param>
    ''' <param name="intRecordId">The value's Record Id.</param>
    ''' <param name="blnDefault">The value's Default value.</param>
    ''' <param name="blnHasData">The value's HasData value.</param>
    ''' <param name="enmValueDataTypeId">The value's DataTypeId value.</param>
    ''' <param name="strValueDataDescription">The value's DataDescription value.</param>
    ''' <returns>Returns the initalized MEvStateValue.</returns>
    ''' <remarks>Also preserves the Label item dictionary by updating it
    ''' with the added MEvStateValue.</remarks>
    Friend Function AddValue( _
        ByVal intRecordId As Integer, ByVal intNumber As Integer, _
        ByVal strLabel As String, ByVal strDescription As String, ByVal blnDefault As Boolean, _
        ByVal blnHasData As Boolean, ByVal enmValueDataTypeId As EMEvValueDataTypeId, _
        ByVal strValueDataDescription As String, ByVal blnIsFixed As Boolean, _
            ByVal blnIsForced As Boolean) As MEvStateValue

        Dim Value As New MEvStateValue(Me, intRecordId, intNumber, strLabel, strDescription, _
            blnHasData, enmValueDataTypeId, strValueDataDescription, blnIsFixed, blnIsForced)

        Add(Value)
        ' A duplicate KeyValue throws ArgumentException after the value has already been added to
        ' the list.
        m_DictionaryByKey.Add(Value.KeyValue, Value)
        ' Empty labels are not indexed and cannot be found by ItemByLabel. A repeated non-empty
        ' label throws ArgumentException.
        If 0 < Len(Value.RRCLabel) Then m_DictionaryByLabel.Add(Value.RRCLabel, Value)
        ' Goes through the property setter so the StandardMissingValueRule flags are updated along
        ' with the default.
        If blnDefault Then DefaultValue = Value

        Return Value

    End Function   'AddValue

    ''' <summary>
    ''' Returns the MEvStateValue in the collection matching the RRC label.
    ''' </summary>
    ''' <param name="strLabel">The state's RRC label.</param>
    ''' <returns>Returns the MEvStateValue matching the state's RRC label.</returns>
    Public Function ItemByLabel(ByVal strLabel As String) As MEvStateValue
        Refresh()
        Try
            ' Exact, case-sensitive match against the trimmed label. A missing label gives
            ' KeyNotFoundException and a Nothing label gives ArgumentNullException; the catch
            ' turns both into Nothing.
            Return m_DictionaryByLabel.Item(strLabel)
        Catch ex As Exception
        End Try
        Return Nothing
    End Function   'ItemByLabel

    ''' <summary>
    ''' Clears the list of state values, dictionaries, and default value property.
    ''' </summary>
    Public Sub ClearAll()
        Clear()
        m_DictionaryByKey.Clear()
        m_DictionaryByLabel.Clear()
        ' Runs after Clear, so the setter's loop finds no values to reset.
        DefaultValue = Nothing
        m_blnRefreshError = False
        'Don't reset the Refresh in progress variable here.
    End Sub   'ClearAll

#End Region   'State Values (ME2StateValue)

End Class   'MEvStateValues
