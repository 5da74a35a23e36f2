Option Explicit On
Option Strict On
Imports System.Data.OleDb
Imports Sfm800DbStructure

''' <summary>
''' This is a collection class for <see cref="MEvDataItem"/> objects.
''' </summary>
Public Class MEvDataItems
    Inherits List(Of MEvDataItem)
    Implements IMemberItems

    '''<summary>This is the name of the Access database table that holds data for this type of object.</summary>
    Private Const m_pridaraTableName As String = "ME2DataItem"
    '''<summary>This dictionary allows efficient access to the feature by key value.</summary>
    Private m_DictionaryByKey As Dictionary(Of String, MEvDataItem) = New Dictionary(Of String, MEvDataItem)
    '''<summary>This dictionary allows efficient access to the feature by internal record id value.</summary>
    Private m_DictionaryById As Dictionary(Of Integer, MEvDataItem) = New Dictionary(Of Integer, MEvDataItem)
    '''<summary>This dictionary allows efficient access to the feature by external data item ID number.</summary>
    Private m_DictionaryByDataItemNumber As Dictionary(Of Integer, MEvDataItem) = New Dictionary(Of Integer, MEvDataItem)
    '''<summary>This tracks the load status of the object. When <b>true</b> items have been loaded from the database.</summary>
    Private IsRefreshed As Boolean = False

    '''<summary>This enumerates the fields in the type-specific database table.</summary>
    Private Enum EFieldName
        ''' <summary>
        ''' Member names must match the table's column names. Refresh and GetDataItem map each
        ''' column by parsing its name into this enumeration, ignoring case, so renaming a member
        ''' stops that column from loading without any error.
        ''' </summary>
        RecordId
        DataItemName
        DataItemNumber
        DataItemLabel
        ValueTypeId
        RequiresIdentifier
        IdentifierName
        IdentifierObjectTypeId
        IdentifierObjectModeId
        DataItemTypeId
        OkToModify
        OkToRemove
        HasItemData
        ItemDataTypeId
        ItemDataDescription
        UtilizationRoleId
        RequiresJobNumber
        RequiresCycleTime
    End Enum


    ''' <summary>This enumerates the hard-coded data item id values for standard data items.</summary>
    ''' <remarks>Standard data items have hard-coded values in their data item number. These values
    ''' record base identity for these values to work properly. The hard-coded data values
    ''' must match the defined values in this enumeration.</remarks>
    Public Enum EMEvDataItemStandard
        ''' <summary>
        ''' The hard-coded data item number of the Run item is -1, so ItemByDataItemNumber(-1)
        ''' returns it once the table is loaded.
        ''' </summary>
        Run = -1
    End Enum 'EMEvDataItemStandard

    ''' <summary>Retrieves the default data item id for the monitoring status data item: <b>Run</b>.</summary>
    Public ReadOnly Property MonitorStatusDataItemDefaultId() As MEvDataItems.EMEvDataItemStandard
        Get
            Return MEvDataItems.EMEvDataItemStandard.Run
        End Get
    End Property


    ''' <summary>Retrieves a data item object given its type-specific key string from the database.</summary>
    ''' <param name="strKey">Key string for the object to be loaded.</param>
    ''' <returns>Reference to the object or <b>null</b> if the key is not found.</returns>
    ''' <remarks>
    ''' This only works if <see ref="MEvDataItem.KeyValue">the object defines a key
    ''' property or method</see> that overrides its base class.
    ''' </remarks>
    Public Function ItemByKey(ByVal strKey As String) As MEvDataItem
        ' Refresh runs outside the Try, so a database failure on the first lookup reaches the
        ' caller instead of turning into Nothing.
        Refresh()
        Try
            ' A missing key raises KeyNotFoundException and a null key raises
            ' ArgumentNullException; the catch turns both into Nothing.
            Return m_DictionaryByKey(strKey)
        Catch excpError As Exception
            Return Nothing
        End Try

    End Function


    ''' <summary>Refreshes the data item collection from the Access database server.</summary>
    ''' <remarks>
    ''' <para>Access object types inherited from <see ref="MDbObject"/> automatically fill the collection
    ''' when it is refreshed from the database.</para>
    ''' <para>This method makes an initial data access which may be slow. If possible delay calling
    ''' it until a collection items is actually needed.</para>
    ''' </remarks>
    Public Sub Refresh() Implements IMemberItems.Refresh
        ' The table is read only once. While IsRefreshed is True, every lookup uses the items
        ' already loaded.
        If IsRefreshed Then
            'Already done there is nothing to do
        Else
            'Wipe the existing collection
            Me.Clear()
            ' The list and all three dictionaries are cleared together, so a load retried after a
            ' failure starts empty rather than meeting its own earlier keys.
            Me.m_DictionaryByKey.Clear()
            Me.m_DictionaryById.Clear()
            Me.m_DictionaryByDataItemNumber.Clear()

            'Load the collection from the Access database server
            Dim strSQL As String = "SELECT * FROM " & Common.SQLDelimit(Me.TableName)
            ' Each load opens its own connection to the primary database. Using closes it even
            ' when reading or adding an item throws.
            Using conConnection As OleDbConnection = New OleDbConnection(Common.DbConfig.ConnectionString(DbConfiguration.EDbType.Primary))
                conConnection.Open()
                Dim cmdCommand As OleDbCommand = conConnection.CreateCommand()
                cmdCommand.CommandText = strSQL
                Using drdReader As OleDbDataReader = cmdCommand.ExecuteReader()
                    While drdReader.Read()

                        'Add a collection item object with defaults
                        Dim intRecordId As Integer = 0
                        ' These defaults apply to any column that is absent, unknown or fails to
                        ' convert, and to nullable columns that hold null. RecordId and
                        ' DataItemNumber start at 0.
                        Dim strDataItemName As String = ""
                        Dim intDataItemNumber As Integer = 0
                        Dim strLabel As String = ""
                        Dim enmValueTypeId As MEvConstants.EMEvValueTypeId = MEvConstants.EMEvValueTypeId.Generic
                        Dim blnRequiresIdentifier As Boolean = False
                        Dim strIdentifierName As String = ""
                        Dim enmIdentifierObjectTypeId As MEvConstants.EMEvIdentifierObjectTypeId = MEvConstants.EMEvIdentifierObjectTypeId.None
                        Dim enmIdentifierObjectModeId As MEvConstants.EMEvIdentifierObjectModeId = MEvConstants.EMEvIdentifierObjectModeId.Id
                        Dim enmDataItemTypeId As MEvConstants.EMEvDataItemTypeId = MEvConstants.EMEvDataItemTypeId.Singleton
                        Dim blnOkToModify As Boolean = False
                        Dim blnOkToRemove As Boolean = False
                        Dim blnHasItemData As Boolean = False
                        Dim enmItemDataTypeId As MEvConstants.EMEvItemDataTypeId = MEvConstants.EMEvItemDataTypeId.Text
                        Dim strItemDataDescription As String = ""
                        Dim enmUtilizationRoleId As MEvConstants.EMEvUtilizationRoleId = MEvConstants.EMEvUtilizationRoleId.Information
                        Dim blnRequiresJobNumber As Boolean = False
                        Dim blnRequiresCycleTime As Boolean = False

                        'Loop through all of the fields in the database
                        For intFieldNumber As Integer = 0 To drdReader.FieldCount - 1
                            ' A null column leaves objValue as Nothing; the cases below that test
                            ' blnIsDBNull then keep their defaults.
                            Dim blnIsDBNull As Boolean = drdReader.IsDBNull(intFieldNumber)
                            Dim objValue As Object = Nothing
                            If Not blnIsDBNull Then objValue = drdReader(intFieldNumber)
                            Dim strFieldName As String = drdReader.GetName(intFieldNumber)

                            'If further process for this field is required, do it here
                            Try
                                ' A column name that is not in EFieldName makes Enum.Parse throw,
                                ' and the catch skips that column, so extra columns are ignored. A
                                ' value that fails to convert is skipped the same way and its
                                ' variable keeps its default.
                                Dim enmFieldName As EFieldName = _
                                    CType([Enum].Parse(GetType(EFieldName), strFieldName, True), EFieldName)
                                Select Case enmFieldName
                                    Case EFieldName.RecordId
                                        ' These three cases have no null test. CInt(Nothing) gives
                                        ' 0, so a null RecordId or DataItemNumber loads as 0, and
                                        ' a null DataItemName loads as Nothing rather than an
                                        ' empty string.
                                        intRecordId = CInt(objValue)
                                    Case EFieldName.DataItemName
                                        strDataItemName = CStr(objValue)
                                    Case EFieldName.DataItemNumber
                                        intDataItemNumber = CInt(objValue)
                                    Case EFieldName.DataItemLabel
                                        If Not blnIsDBNull Then strLabel = CStr(objValue)
                                    Case EFieldName.ValueTypeId
                                        ' CType does not check that the number is defined in the
                                        ' enumeration, so an unknown code is kept as it is.
                                        If Not blnIsDBNull Then enmValueTypeId = CType(objValue, MEvConstants.EMEvValueTypeId)
                                    Case EFieldName.RequiresIdentifier
                                        If Not blnIsDBNull Then blnRequiresIdentifier = CBool(objValue)
                                    Case EFieldName.IdentifierName
                                        If Not blnIsDBNull Then strIdentifierName = CStr(objValue)
                                    Case EFieldName.IdentifierObjectTypeId
                                        If Not blnIsDBNull Then enmIdentifierObjectTypeId = CType(objValue, MEvConstants.EMEvIdentifierObjectTypeId)
                                    Case EFieldName.IdentifierObjectModeId
                                        If Not blnIsDBNull Then enmIdentifierObjectModeId = CType(objValue, MEvConstants.EMEvIdentifierObjectModeId)
                                    Case EFieldName.DataItemTypeId
                                        If Not blnIsDBNull Then enmDataItemTypeId = CType(objValue, MEvConstants.EMEvDataItemTypeId)
                                    Case EFieldName.OkToModify
                                        If Not blnIsDBNull Then blnOkToModify = CBool(objValue)
                                    Case EFieldName.OkToRemove
                                        If Not blnIsDBNull Then blnOkToRemove = CBool(objValue)
                                    Case EFieldName.HasItemData
                                        If Not blnIsDBNull Then blnHasItemData = CBool(objValue)
                                    Case EFieldName.ItemDataTypeId
                                        If Not blnIsDBNull Then enmItemDataTypeId = CType(objValue, MEvConstants.EMEvItemDataTypeId)
                                    Case EFieldName.ItemDataDescription
                                        If Not blnIsDBNull Then strItemDataDescription = CStr(objValue)
                                    Case EFieldName.UtilizationRoleId
                                        If Not blnIsDBNull Then enmUtilizationRoleId = CType(objValue, MEvConstants.EMEvUtilizationRoleId)
                                    Case EFieldName.RequiresJobNumber
                                        If Not blnIsDBNull Then blnRequiresJobNumber = CBool(objValue)
                                    Case EFieldName.RequiresCycleTime
                                        If Not blnIsDBNull Then blnRequiresCycleTime = CBool(objValue)
                                End Select
                            Catch excpError As Exception
                                'Just skip handling this field
                            End Try
                        Next intFieldNumber

                        'Add the new item into the collection
                        Dim oValueList As MEvValueList = Nothing
                        ' Only session-list and state-list items get a value list; every other
                        ' value type is added with Nothing.
                        Select Case enmValueTypeId
                            Case MEvConstants.EMEvValueTypeId.SessionList
                                oValueList = GetValueListByRecordId(intRecordId, Parent.SessionListDataItem)
                            Case MEvConstants.EMEvValueTypeId.StateList
                                oValueList = GetValueListByRecordId(intRecordId, Parent.StateListDataItem)
                        End Select
                        ' AddItem1 throws if the key, record id or data item number repeats an
                        ' earlier row. That exception leaves Refresh with IsRefreshed still False
                        ' and the collection partly filled.
                        AddItem1(intRecordId, intDataItemNumber, strDataItemName, strLabel, blnRequiresIdentifier, strIdentifierName, _
                            enmIdentifierObjectTypeId, enmIdentifierObjectModeId, enmDataItemTypeId, _
                            blnOkToModify, blnOkToRemove, enmValueTypeId, oValueList, blnHasItemData, enmItemDataTypeId, _
                            strItemDataDescription, enmUtilizationRoleId, blnRequiresJobNumber, blnRequiresCycleTime)
                    End While

                End Using
            End Using

            ' This is set only after every row has been added, so a load that throws is redone
            ' from scratch on the next call.
            IsRefreshed = True
        End If

    End Sub


    ''' <summary>
    ''' Reads one row by record id straight from the table and bypasses the loaded collection, which
    ''' it neither uses nor changes. Returns the first matching row, or Nothing when no row matches.
    ''' The connection string always comes from the primary database configuration.
    ''' </summary>
    Public Function GetDataItem(ByVal primaryConnectionString As String, ByVal dataItemRecordId As Integer) As MEvDataItem
        '11/16/11 This is used to get a data item for purposes forcing reload of possiby changed data.
        Dim strSQL As String = "SELECT * FROM " & Common.SQLDelimit(Me.TableName) & " WHERE " & _
            Common.SQLDelimit(EFieldName.RecordId.ToString) & " = " & dataItemRecordId
        ' Debug.Print calls are compiled only into builds that define DEBUG.
        Debug.Print(strSQL)
        Using conConnection As OleDbConnection = New OleDbConnection(Common.DbConfig.ConnectionString(DbConfiguration.EDbType.Primary))
            conConnection.Open()
            Dim cmdCommand As OleDbCommand = conConnection.CreateCommand()
            cmdCommand.CommandText = strSQL
            Using drdReader As OleDbDataReader = cmdCommand.ExecuteReader()
                While drdReader.Read()
                    'Add a collection item object with defaults
                    Dim intRecordId As Integer = 0
                    Dim strDataItemName As String = ""
                    Dim intDataItemNumber As Integer = 0
                    Dim strLabel As String = ""
                    Dim enmValueTypeId As MEvConstants.EMEvValueTypeId = MEvConstants.EMEvValueTypeId.Generic
                    Dim blnRequiresIdentifier As Boolean = False
                    Dim strIdentifierName As String = ""
                    Dim enmIdentifierObjectTypeId As MEvConstants.EMEvIdentifierObjectTypeId = MEvConstants.EMEvIdentifierObjectTypeId.None
                    Dim enmIdentifierObjectModeId As MEvConstants.EMEvIdentifierObjectModeId = MEvConstants.EMEvIdentifierObjectModeId.Id
                    Dim enmDataItemTypeId As MEvConstants.EMEvDataItemTypeId = MEvConstants.EMEvDataItemTypeId.Singleton
                    Dim blnOkToModify As Boolean = False
                    Dim blnOkToRemove As Boolean = False
                    Dim blnHasItemData As Boolean = False
                    Dim enmItemDataTypeId As MEvConstants.EMEvItemDataTypeId = MEvConstants.EMEvItemDataTypeId.Text
                    Dim strItemDataDescription As String = ""
                    Dim enmUtilizationRoleId As MEvConstants.EMEvUtilizationRoleId = MEvConstants.EMEvUtilizationRoleId.Information
                    Dim blnRequiresJobNumber As Boolean = False
                    Dim blnRequiresCycleTime As Boolean = False

                    'Loop through all of the fields in the database
                    For intFieldNumber As Integer = 0 To drdReader.FieldCount - 1
                        Dim blnIsDBNull As Boolean = drdReader.IsDBNull(intFieldNumber)
                        Dim objValue As Object = Nothing
                        If Not blnIsDBNull Then objValue = drdReader(intFieldNumber)
                        Dim strFieldName As String = drdReader.GetName(intFieldNumber)

                        'If further process for this field is required, do it here
                        Try
                            ' This field mapping repeats the one in Refresh. A column that is
                            ' added or renamed must be handled in both places, or the two paths
                            ' will build different items from the same row.
                            Dim enmFieldName As EFieldName = _
                                CType([Enum].Parse(GetType(EFieldName), strFieldName, True), EFieldName)
                            Select Case enmFieldName
                                Case EFieldName.RecordId
                                    intRecordId = CInt(objValue)
                                Case EFieldName.DataItemName
                                    strDataItemName = CStr(objValue)
                                Case EFieldName.DataItemNumber
                                    intDataItemNumber = CInt(objValue)
                                Case EFieldName.DataItemLabel
                                    If Not blnIsDBNull Then strLabel = CStr(objValue)
                                Case EFieldName.ValueTypeId
                                    If Not blnIsDBNull Then enmValueTypeId = CType(objValue, MEvConstants.EMEvValueTypeId)
                                Case EFieldName.RequiresIdentifier
                                    If Not blnIsDBNull Then blnRequiresIdentifier = CBool(objValue)
                                Case EFieldName.IdentifierName
                                    If Not blnIsDBNull Then strIdentifierName = CStr(objValue)
                                Case EFieldName.IdentifierObjectTypeId
                                    If Not blnIsDBNull Then enmIdentifierObjectTypeId = CType(objValue, MEvConstants.EMEvIdentifierObjectTypeId)
                                Case EFieldName.IdentifierObjectModeId
                                    If Not blnIsDBNull Then enmIdentifierObjectModeId = CType(objValue, MEvConstants.EMEvIdentifierObjectModeId)
                                Case EFieldName.DataItemTypeId
                                    If Not blnIsDBNull Then enmDataItemTypeId = CType(objValue, MEvConstants.EMEvDataItemTypeId)
                                Case EFieldName.OkToModify
                                    If Not blnIsDBNull Then blnOkToModify = CBool(objValue)
                                Case EFieldName.OkToRemove
                                    If Not blnIsDBNull Then blnOkToRemove = CBool(objValue)
                                Case EFieldName.HasItemData
                                    If Not blnIsDBNull Then blnHasItemData = CBool(objValue)
                                Case EFieldName.ItemDataTypeId
                                    If Not blnIsDBNull Then enmItemDataTypeId = CType(objValue, MEvConstants.EMEvItemDataTypeId)
                                Case EFieldName.ItemDataDescription
                                    If Not blnIsDBNull Then strItemDataDescription = CStr(objValue)
                                Case EFieldName.UtilizationRoleId
                                    If Not blnIsDBNull Then enmUtilizationRoleId = CType(objValue, MEvConstants.EMEvUtilizationRoleId)
                                Case EFieldName.RequiresJobNumber
                                    If Not blnIsDBNull Then blnRequiresJobNumber = CBool(objValue)
                                Case EFieldName.RequiresCycleTime
                                    If Not blnIsDBNull Then blnRequiresCycleTime = CBool(objValue)
                            End Select
                        Catch excpError As Exception
                            'Just skip handling this field
                        End Try
                    Next intFieldNumber

                    'Add the new item into the collection
                    Dim oValueList As MEvValueList = Nothing
                    Select Case enmValueTypeId
                        Case MEvConstants.EMEvValueTypeId.SessionList
                            oValueList = GetValueListByRecordId(intRecordId, Parent.SessionListDataItem)
                        Case MEvConstants.EMEvValueTypeId.StateList
                            oValueList = GetValueListByRecordId(intRecordId, Parent.StateListDataItem)
                    End Select
                    ' The item is built but not added to this collection, so ItemById and the
                    ' other lookups still return the copy loaded by Refresh.
                    Dim dataItem As MEvDataItem = MEvDataItem.Create(intRecordId, intDataItemNumber, strDataItemName, strLabel, _
                                              blnRequiresIdentifier, strIdentifierName, _
                                              enmIdentifierObjectTypeId, enmIdentifierObjectModeId, enmDataItemTypeId, _
                                              blnOkToModify, blnOkToRemove, enmValueTypeId, oValueList, blnHasItemData, enmItemDataTypeId, _
                                              strItemDataDescription, enmUtilizationRoleId, blnRequiresJobNumber, blnRequiresCycleTime)
                    Try
                        Debug.Print(String.Format("Got data item {0}: {1}", intDataItemNumber, strDataItemName))
                    Catch ex As Exception
                        Debug.Print(ex.ToString())
                    End Try
                    ' Returning inside the loop means any further rows with the same id are never
                    ' read.
                    Return dataItem
                End While
            End Using
        End Using
        Return Nothing
    End Function


    '''<summary>Adds a data item object to this collection.</summary>
    ''' <param name="intRecordId">Internal record identifier</param>
    ''' <param name="intDataItemNumber">Data item number that appears in custom reports</param>
    ''' <param name="strDataItemName">Data item name</param>
    ''' <param name="strLabel">Label name if different from data item name (defaults to null)</param>
    ''' <param name="blnRequiresIdentifier">
    ''' Logical flag, if <b>true</b>, data on this data item page requires an identifier object
    ''' (defaults to <b>false</b>)
    ''' </param>
    ''' <param name="strIdentifierName">Identifier name (defaults to null)</param>
    ''' <param name="enmIdentifierObjectTypeId">
    ''' <para>If the data item requires an identifier this identifies the
    ''' <see ref="MEvConstants.EMEvIdentifierObjectTypeId">identifier object type</see> used to gather
    ''' data for the data item</para>.
    ''' <para>The data item must identify one and only one object type with multiple instances
    ''' on any specific machine.</para>
    ''' </param>
    ''' <param name="enmIdentifierObjectModeId">
    ''' <para>If the data item requires an identifier this identifies the
    ''' <see ref="MEvConstants.EMEvIdentifierObjectModeId">identifier object mode</see> used to gather
    ''' data for the data item.</para>
    ''' <para>Thus the combination of <see ref="EMEvIdentifierObjectTypeId">identifier object type</see>
    ''' and identifier object mode must select the same instances of object for all machines that
    ''' use the same database configuration.</para>
    ''' </param>
    ''' <param name="enmDataItemTypeId">
    ''' Defines the type of data item
    ''' (defaults to <see ref="MEvConstants.EMEvDataItemTypeId.Singleton">Singleton</see>)
    ''' </param>
    ''' <param name="blnOkToModify">
    ''' <b>True</b> indicates that the data item is defined locally on the data collector and may
    ''' modify values; <b>false</b> (default) indicates that the data item should not be
    ''' modified in the description of the local machine event.
    ''' </param>
    ''' <param name="blnOkToRemove">
    ''' <b>True</b> indicates that the data item should be used to identify and explicitly remove
    ''' values for the local machine event; <b>false</b> (default) indicates that the data item
    ''' is not to be used for this purpose.
    ''' </param>
    ''' <param name="enmValueTypeId">
    ''' Defines the type of values on the data item page
    ''' (defaults to <see ref="MEvConstants.EMEvValueTypeId.Generic">Generic</see>)
    ''' </param>
    ''' <returns>Reference to the new data item object</returns>
    Private Function AddItem1(ByVal intRecordId As Integer, _
                              ByVal intDataItemNumber As Integer, _
                              ByVal strDataItemName As String, _
                              Optional ByVal strLabel As String = Nothing, _
                              Optional ByVal blnRequiresIdentifier As Boolean = False, _
                              Optional ByVal strIdentifierName As String = Nothing, _
                              Optional ByVal enmIdentifierObjectTypeId As MEvConstants.EMEvIdentifierObjectTypeId = MEvConstants.EMEvIdentifierObjectTypeId.None, _
                              Optional ByVal enmIdentifierObjectModeId As MEvConstants.EMEvIdentifierObjectModeId = MEvConstants.EMEvIdentifierObjectModeId.Id, _
                              Optional ByVal enmDataItemTypeId As MEvConstants.EMEvDataItemTypeId = MEvConstants.EMEvDataItemTypeId.Singleton, _
                              Optional ByVal blnOkToModify As Boolean = False, _
                              Optional ByVal blnOkToRemove As Boolean = False, _
                              Optional ByVal enmValueTypeId As MEvConstants.EMEvValueTypeId = MEvConstants.EMEvValueTypeId.Generic, _
                              Optional ByRef oValueList As MEvValueList = Nothing, _
                              Optional ByVal blnHasItemData As Boolean = False, _
                              Optional ByVal enmItemDataTypeId As MEvConstants.EMEvItemDataTypeId = MEvConstants.EMEvItemDataTypeId.Text, _
                              Optional ByVal strItemDataDescription As String = Nothing, _
                              Optional ByVal enmUtilizationRoleId As MEvConstants.EMEvUtilizationRoleId = MEvConstants.EMEvUtilizationRoleId.Information, _
                              Optional ByVal blnRequiresJobNumber As Boolean = False, _
                              Optional ByVal blnRequiresCycleTime As Boolean = False _
                              ) As MEvDataItem

        'Add new item
        Dim item As MEvDataItem = _
            MEvDataItem.Create(intRecordId, intDataItemNumber, strDataItemName, strLabel, _
                blnRequiresIdentifier, strIdentifierName, _
                enmIdentifierObjectTypeId, enmIdentifierObjectModeId, enmDataItemTypeId, _
                blnOkToModify, blnOkToRemove, enmValueTypeId, oValueList, blnHasItemData, enmItemDataTypeId, _
                strItemDataDescription, enmUtilizationRoleId, blnRequiresJobNumber, blnRequiresCycleTime)
        ' The item goes into the list before the dictionaries. A duplicate found by any Add below
        ' therefore leaves the item in the list without a full set of dictionary entries.
        Add(item)
        ' KeyValue, RecordId and DataItemNumber must each be unique across the table.
        ' Dictionary.Add throws on a repeat, and it also throws on a null KeyValue.
        m_DictionaryByKey.Add(item.KeyValue, item)
        m_DictionaryById.Add(item.Properties.RecordId, item)
        m_DictionaryByDataItemNumber.Add(item.Properties.DataItemNumber, item)

        'Return new item
        Return item
    End Function


    '''<summary>Returns the parent that owns this collection of objects.</summary>
    ''' <value>Handler for the owning parent</value>
    ''' <returns>Parent that owns the owning collection (defaults to the machine event handler)</returns>
    ''' <remarks>The parent may not be set and never changes once retrieved.</remarks>
    Friend ReadOnly Property Parent() As MEvHandler
        Get
            ' The handler is read on first use and cached. If it is still Nothing, it is asked for
            ' again on the next read.
            If m_Parent Is Nothing Then m_Parent = MyData.MachineEventHandler
            Return m_Parent
        End Get
    End Property
    Private m_Parent As MEvHandler = Nothing

    ''' <summary>
    ''' Returns Nothing when no membership is given, when the membership has no containers for the
    ''' record, or when its first container is not an MEvValueList. Containers after the first are
    ''' never examined.
    ''' </summary>
    Private Function GetValueListByRecordId(ByVal intRecordId As Integer, ByRef oMbr As Membership) As MEvValueList
        If oMbr Is Nothing Then
            Return Nothing
        Else
            'Loop through things
            Dim itmItem As MEvDataItem = MEvDataItem.Create(intRecordId)
            ' A bare item built from the record id stands in for the data item, which is not yet
            ' in this collection while it is being loaded.
            Dim itmContainers As MemberItemContainers = oMbr(itmItem)
            itmContainers.Refresh()
            For Each itmContainer As IMemberContainer In itmContainers
                Return TryCast(itmContainer, MEvValueList)
            Next
            Return Nothing
        End If
    End Function

    ''' <summary>Returns the name of the table that holds data for this object type.</summary>
    ''' <value>Table name as a string</value>
    ''' <returns>String that is the table name</returns>
    Public ReadOnly Property TableName() As String Implements IMemberItems.TableName
        Get
            Return m_pridaraTableName
        End Get
    End Property


    ''' <summary>Returns the name of the primary key column (the id number) in the table.</summary>
    ''' <value>Id field namel as a string</value>
    ''' <returns>String that is the name of the primary key field for the table</returns>
    Public ReadOnly Property IdField() As String Implements IMemberItems.IdField
        Get
            ' Gives the enum member name "RecordId", which must match the table's key column.
            Return EFieldName.RecordId.ToString
        End Get
    End Property


    ''' <summary>Determines whether an object is a member of this generic collection.</summary>
    ''' <param name="obj">Object to be tested for membership.</param>
    ''' <returns><b>True</b> if the object may be a member of this object; <b>false</b> otherwise.</returns>
    ''' <remarks>All data items have the same type.</remarks>
    Public Function IsMemberItem(ByVal obj As Object) As Boolean Implements IMemberItems.IsMemberItem
        If obj Is Nothing Then
            Return False
        Else
            ' Requires an exact type match, so instances of classes derived from MEvDataItem are
            ' rejected.
            Return GetType(MEvDataItem).Equals(obj.GetType)
        End If
    End Function


    ''' <summary>Returns a reference to the object with the parameterized data item number.</summary>
    ''' <param name="intId">Data item number of the object to be retrieved</param>
    ''' <returns>Reference to the generic object or <b>null</b> if the number is not in the collection</returns>
    Public Function ItemByDataItemNumber(ByVal intId As Integer) As IMemberItem
        'Look up the item in the dictionary
        Refresh()
        Try
            ' Triggers the one-time load on first use; a number that is not in the table returns
            ' Nothing.
            Return DirectCast(m_DictionaryByDataItemNumber.Item(intId), IMemberItem)
        Catch excpError As Exception
            Return Nothing
        End Try

    End Function


    ''' <summary>Returns a reference to the object with the parameterized id.</summary>
    ''' <param name="intId">Id of the object to be retrieved</param>
    ''' <returns>Reference to the generic object or <b>null</b> if the id is not in the collection</returns>
    Public Function ItemById(ByVal intId As Integer) As IMemberItem Implements IMemberItems.ItemById
        'Look up the item in the dictionary
        Refresh()
        Try
            ' Triggers the one-time load on first use; an id that is not in the table returns
            ' Nothing.
            Return DirectCast(m_DictionaryById.Item(intId), IMemberItem)
        Catch excpError As Exception
            Return Nothing
        End Try

    End Function


    ''' <summary>Returns a reference to the object with the parameterized reference.</summary>
    ''' <param name="r">Reference to an object reference</param>
    ''' <returns>Reference to the generic object or <b>null</b> if the id is not in the collection</returns>
    Public Function ItemByReference(ByVal r As IMEvDataItem) As MEvDataItem
        'Look up the item in the dictionary
        If r Is Nothing Then
            Return Nothing
        Else
            ' Matches BaseRecordId against internal record ids, so the reference must carry the
            ' record id, not the data item number.
            Return TryCast(ItemById(r.BaseRecordId), MEvDataItem)
        End If

    End Function


    ''' <summary>Returns the name of the primary key column (the id number) for the object type.</summary>
    ''' <value>Id column name</value>
    ''' <returns>Id column as a string</returns>
    ''' <remarks>Data items use a custom name for this value.</remarks>
    Public ReadOnly Property ItemIdField() As String Implements IMemberItems.ItemIdField
        Get
            ' Differs from IdField, which gives "RecordId", the key column of this table itself.
            Return "DataItemId"
        End Get
    End Property


    ''' <summary>Returns a brief descriptive name for the type of member item base table.</summary>
    ''' <value>Name that is usually a single word</value>
    ''' <returns>Descriptive name for the data item member item type</returns>
    Public ReadOnly Property TypeName() As String Implements IMemberItems.TypeName
        Get
            Return "Machine Event Data Item"
        End Get
    End Property


    ''' <summary>Returns a brief pluralizable descriptive name for the type of member item type.</summary>
    ''' <value>Name that is normally a single word plus "s"</value>
    ''' <returns>Pluralizable descriptive name for the data item member item type</returns>
    Public ReadOnly Property TypeNamePlural() As String Implements IMemberItems.TypeNamePlural
        Get
            Return "Machine Event Data Items"
        End Get
    End Property


End Class 'MEvDataItems
