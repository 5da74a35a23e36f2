' Loads every row of the data item table into an in-memory list of DataItem objects, plus a
' dictionary keyed by record id, and keeps both in step through Clear and Refresh. Create is the
' only way to build one, and it loads immediately. Refresh rebuilds from scratch on each call,
' including every call to ItemListByUtilizationRole. Columns are matched by name, not position;
' missing or null columns fall back to the DataItem defaults, and rows that fail DataItem.IsValid
' are dropped. Any load error is shown in a message box and leaves both collections empty.
Namespace MachineEvent
''' <summary>
''' Manage the list of Data Items
''' </summary>
''' <remarks>
''' Reference: Documentation/Design/Data Entry/Database Specification Documentation.doc
''' MachineEvent Table Specification
''' Machine Event Dictionary Specification
''' 
''' Provides a single interface for presenting Session States to the user.
''' Only presently used for business logic.
''' </remarks>
Public Class DataItems : Inherits List(Of DataItem)
    Implements Membership.Members

#Region "Constructors"
    ''' <summary>
    ''' Returns a loaded list. After a database failure it returns an empty list once the error box
    ''' is dismissed, never Nothing.
    ''' </summary>
    Public Shared Function Create() As DataItems
        Dim result As New DataItems
        result.Refresh()
        Return result
    End Function

#End Region ' Constructors

    Public Enum StandardDataItemEnum
        [Run] = -1
    End Enum
    ''' <summary>
    ''' The default id is -1 (Run). Nothing here creates an item with that id, so ItemById returns
    ''' Nothing for it unless the table holds a row with RecordId -1.
    ''' </summary>
    Public Const MonitorStatusDataItemDefaultId As StandardDataItemEnum = StandardDataItemEnum.Run

    ' Available columns in the database table
    Private Enum ColumnEnum
        ''' <summary>
        ''' Member names must equal the table's column names, ignoring case, because Refresh matches
        ''' columns by these names. Their order and numeric values do not matter.
        ''' </summary>
        RecordId

        DataItemName
        DataItemNumber
        DataItemLabel
        ValueTypeId
        RequiresIdentifier
        IdentifierName

        IdentifierObjectTypeId
        DataItemTypeId
        OkToModify
        OkToRemove
        IdentifierObjectModeId

        HasItemData
        ItemDataTypeId
        ItemDataDescription
        UtilizationRoleId

        ''' <summary>
        ''' These four columns are recognized but have no Case in Refresh, so their values are
        ''' matched and then discarded.
        ''' </summary>
        AllowRrcTemplate
        TemplateProgramNumber
        UseAlternateImage
        AlternateImageId

        ' can only be appended to the table without migration
        RequiresJobNumber
        JobNumberDefault
        RequiresCycleTime
        CycleTimeSecondsDefault
        CycleTimeMinutesTemplatePrefix
    End Enum

    ' Enable access to each Item to be accessed by its unique ID
    Public Class DataItemsById : Inherits Dictionary(Of Integer, DataItem)
    End Class

    ''' <summary>
    ''' Holds the same DataItem objects as the list. Clear and Refresh keep both in step, but List
    ''' methods such as Add or Remove called directly bypass the dictionary.
    ''' </summary>
    Public ReadOnly Property ById() As DataItemsById
        Get
            Return Me._byId
        End Get
    End Property

    ''' <summary>
    ''' Shows a modal selection window preloaded with the current item and this list, then returns
    ''' whatever the window reports as selected once it closes.
    ''' </summary>
    Public Function Choose(ByVal mw As MainWindow, _
                           ByVal currentDataItem As DataItem) As DataItem
        Dim dlg As New DataItemSelectWindow(mw, currentDataItem, Me)
        dlg.ShowDialog()
        Choose = dlg.SelectedDataItem
        dlg.Close() : dlg = Nothing
    End Function

    Private _byId As DataItemsById ' lookup table by session ID
    ''' <summary>
    ''' Private, so instances come only from Create.
    ''' </summary>
    Private Sub New()
        MyBase.New()
        Me._byId = New DataItemsById
    End Sub

    ''' <summary>
    ''' Refresh and TableName both use this name, so the query and the membership interface refer to
    ''' the same table.
    ''' </summary>
    Private Const _tableName = "ME2DataItem"
    Private Const _dataItemIdName = "DataItemId"

    ''' <summary>
    ''' Overloads with List's own signature hides List.Clear. A caller holding the object as List(Of
    ''' DataItem) would clear only the list and leave ById populated.
    ''' </summary>
    Public Overloads Sub Clear()
        MyBase.Clear()
        Me.ById.Clear()
    End Sub

    ''' <summary>
    ''' Each call discards the current contents first, so existing DataItem objects are replaced by
    ''' new ones, and their cached picklists and value lists are left behind with them.
    ''' </summary>
    Public Overloads Sub Refresh() Implements Membership.Members.Refresh
        ' re-initialize with current data (or none at all)
        Me.Clear()

        ' Open the database for readonly usage
        Using cn As New OleDb.OleDbConnection _
        (GlobalData.MyRoot.Configuration.DbConfig.ConnectionString(Sfm800DbStructure.DbConfiguration.EDbType.Mpp))

            Try
                ' Extract all the MachineEvents
                Dim sql As String = String.Format("SELECT * FROM [{0}] ORDER BY [{1}]", _
                                                  Me.TableName, ColumnEnum.DataItemName.ToString)
                Using da As New OleDb.OleDbDataAdapter(sql, cn)
                    Using ds = New DataSet
                        Try
                            ' Fill opens the closed connection for the query and closes it again.
                            da.Fill(ds)

                            ' Translate rows into Data Items
                            Dim row As DataRow
                            ' Rows arrive sorted by DataItemName, so the list is in name order.
                            For Each row In ds.Tables(0).Rows
                                ' These are the defaults
                                Dim recordId As Integer = 0
                                Dim dataItemName As String = ""
                                Dim dataItemNumber As Integer = 0
                                Dim dataItemLabel As String = ""
                                Dim valueTypeId As MdiValue.ValueTypeIdEnum = MdiValue.ValueTypeIdEnum.Generic
                                Dim requiresIdentifier As Boolean = False
                                Dim identifierName As String = ""

                                Dim identifierObjectTypeId As IdentifierObjectInterface.TypeIdEnum = IdentifierObjectInterface.TypeIdEnum.None
                                Dim dataItemTypeId As DataItem.DataItemTypeIdEnum = DataItem.DataItemTypeIdEnum.Singleton
                                Dim isModifiable As Boolean = False
                                Dim isRemovable As Boolean = False
                                Dim identifierObjectModeId As IdentifierObjectInterface.ModeIdEnum = IdentifierObjectInterface.ModeIdEnum.Id
                                Dim hasItemData As Boolean = False
                                Dim itemDataTypeId As DataItem.ItemDataTypeIdEnum = DataItem.ItemDataTypeIdEnum.TextValue
                                Dim itemDataDescription As String = ""
                                Dim utilizationRoleId As DataItem.UtilizationRoleIdEnum = DataItem.UtilizationRoleIdEnum.Information

                                Dim requiresCycleTime As Boolean = DataItem.DefaultRequiresCycleTime
                                Dim requiresJobNumber As Boolean = DataItem.DefaultRequiresCycleTime
                                Dim jobNumberDefault As String = DataItem.DefaultJobNumberDefault
                                Dim cycleTimeSecondsDefault As Integer = DataItem.DefaultCycleTimeSecondsDefault
                                Dim cycleTimeMinutesTemplatePrefix As String = DataItem.DefaultCycleTimeMinutesTemplatePrefix

                                ' Explicity extract each field avoid column order issues in the database
                                For Each col As DataColumn In ds.Tables(0).Columns
                                    ' Each table column is compared with every ColumnEnum name; a
                                    ' column with no matching name is ignored.
                                    For Each columnEnumValue As ColumnEnum In _
                                    System.Enum.GetValues(GetType(ColumnEnum))
                                        If columnEnumValue.ToString().Equals _
                                        (col.ColumnName, StringComparison.InvariantCultureIgnoreCase) Then
                                            Dim objValue As Object = row(col)
                                            ' Nulls are skipped, which leaves the default in
                                            ' place. A non-null value that CType cannot convert
                                            ' throws, and the catch turns that into an empty list.
                                            If Not objValue.Equals(DBNull.Value) Then
                                                Select Case columnEnumValue

                                                    Case ColumnEnum.RecordId
                                                        recordId = CType(objValue, Integer)

                                                    Case ColumnEnum.DataItemName
                                                        dataItemName = objValue.ToString

                                                    Case ColumnEnum.DataItemNumber
                                                        dataItemNumber = CType(objValue, Integer)

                                                    Case ColumnEnum.DataItemLabel
                                                        dataItemLabel = objValue.ToString

                                                    Case ColumnEnum.ValueTypeId
                                                        valueTypeId = CType(objValue, MdiValue.ValueTypeIdEnum)

                                                    Case ColumnEnum.RequiresIdentifier
                                                        requiresIdentifier = CType(objValue, Boolean)

                                                    Case ColumnEnum.IdentifierName
                                                        identifierName = objValue.ToString

                                                    Case ColumnEnum.IdentifierObjectTypeId
                                                        identifierObjectTypeId = CType(objValue, IdentifierObjectInterface.TypeIdEnum)
                                                    Case ColumnEnum.DataItemTypeId
                                                        dataItemTypeId = CType(objValue, DataItem.DataItemTypeIdEnum)
                                                    Case ColumnEnum.OkToModify
                                                        isModifiable = CType(objValue, Boolean)
                                                    Case ColumnEnum.OkToRemove
                                                        isRemovable = CType(objValue, Boolean)
                                                    Case ColumnEnum.IdentifierObjectModeId
                                                        identifierObjectModeId = CType(objValue, IdentifierObjectInterface.ModeIdEnum)
                                                    Case ColumnEnum.HasItemData
                                                        hasItemData = CType(objValue, Boolean)
                                                    Case ColumnEnum.ItemDataTypeId
                                                        itemDataTypeId = CType(objValue, DataItem.ItemDataTypeIdEnum)
                                                    Case ColumnEnum.ItemDataDescription
                                                        itemDataDescription = objValue.ToString

                                                    Case ColumnEnum.UtilizationRoleId
                                                        utilizationRoleId = CType(objValue, DataItem.UtilizationRoleIdEnum)

                                                    Case ColumnEnum.RequiresJobNumber
                                                        requiresJobNumber = CType(objValue, Boolean)
                                                    Case ColumnEnum.RequiresCycleTime
                                                        requiresCycleTime = CType(objValue, Boolean)
                                                    Case ColumnEnum.JobNumberDefault
                                                        jobNumberDefault = objValue.ToString
                                                    Case ColumnEnum.CycleTimeSecondsDefault
                                                        cycleTimeSecondsDefault = CType(objValue, Integer)
                                                    Case ColumnEnum.CycleTimeMinutesTemplatePrefix
                                                        cycleTimeMinutesTemplatePrefix = objValue.ToString

                                                End Select
                                            End If
                                        End If
                                    Next columnEnumValue
                                Next col

                                ' create the session object
                                Dim mev As New DataItem(recordId, _
                                                        dataItemName, dataItemNumber, dataItemLabel, _
                                                        valueTypeId, requiresIdentifier, identifierName, _
                                                        identifierObjectTypeId, dataItemTypeId, _
                                                        isModifiable, isRemovable, identifierObjectModeId, _
                                                        hasItemData, itemDataTypeId, itemDataDescription, _
                                                        utilizationRoleId, requiresJobNumber, jobNumberDefault, _
                                                        requiresCycleTime, cycleTimeSecondsDefault, _
                                                        cycleTimeMinutesTemplatePrefix)

                                ' Add to collections when valid only
                                If mev.IsValid Then
                                    ' Rows with RecordId 0, an empty name, or item data without a
                                    ' description are dropped without any message.
                                    Me.Add(mev)
                                    ' Dictionary.Add throws on a repeated RecordId, so two rows
                                    ' with the same id abort the load, and the catch below empties
                                    ' both collections.
                                    Me.ById.Add(mev.Id, mev)
                                End If

                            Next row
                        Catch ex As Exception
                            ' A failure part way through discards the rows already added, so
                            ' callers get either all valid rows or none.
                            System.Windows.MessageBox.Show(ex.ToString)
                            Me.Clear()
                        End Try
                    End Using
                End Using
            Catch ex As Exception
                ' Covers failures outside the inner block, such as building the adapter.
                System.Windows.MessageBox.Show(ex.ToString)
                Me.Clear()
            End Try

        End Using

    End Sub

    ''' <summary>
    ''' A missing id makes the dictionary indexer throw, and the exception is caught here to return
    ''' Nothing. ById is not refreshed first.
    ''' </summary>
    Public Function ItemById(ByVal intId As Integer) As DataItem
        Try
            Return Me.ById(intId)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function ItemListByUtilizationRole _
    (ByVal roleId As DataItem.UtilizationRoleIdEnum) As List(Of DataItem)
        Dim retVal As New List(Of DataItem)

        ' Reloads from the database on every call and replaces the list contents before filtering.
        ' For example, asking for Production returns only rows stored with role 1.
        Refresh()

        For Each item As DataItem In Me
            If item.UtilizationRoleId = roleId Then
                retVal.Add(item)
            End If
        Next

        Return retVal
    End Function

#Region "Members interface" 'Implements Membership.Members"

    Public Function IsValidMember(ByVal member As Object) As Boolean _
    Implements Membership.Members.IsValidMember
        ' Accepts DataItem and any subclass of it, and rejects Nothing.
        If member Is Nothing Then
            Return False
        End If
        Return TypeOf member Is DataItem
    End Function

    Public ReadOnly Property IdFieldName As String Implements Membership.Members.IdFieldName
        Get
            ' Returns the name RecordId, the same column Refresh maps to DataItem.RecordId.
            Return ColumnEnum.RecordId.ToString
        End Get
    End Property

    Public ReadOnly Property MemberIdFieldName As String _
    Implements Membership.Members.MemberIdFieldName
        Get
            ' Returns DataItemId, which differs from the RecordId name given by IdFieldName.
            Return _dataItemIdName
        End Get
    End Property

    Public ReadOnly Property TableName As String Implements Membership.Members.TableName
        Get
            Return _tableName
        End Get
    End Property

#End Region

End Class ' DataItems
End Namespace
