' Loads the values of one picklist from the main database and builds picklists from membership
' rows. Picklists describes the ME2Picklist table to the membership code, and LoadFromDataRow
' turns a row into a Picklist through Picklist.Create. Create trims the name, rejects a blank one
' and calls Refresh straight away, so every picklist it returns is already loaded. Refresh reads
' the ME2PicklistValue rows whose ListRecordId equals the picklist's RecordId, keeps only the
' valid ones, and stores each both in list order and in ById. If loading fails, the exception is
' shown in a message box and the list is emptied.
Namespace MachineEvent
Public Class Picklist
    Inherits List(Of PicklistValue)
    Implements Membership.Container

#Region "Lists"
    ''' <summary>
    ''' Maps a value's RecordId to the value. Refresh fills it alongside the list, so both hold the
    ''' same valid values.
    ''' </summary>
    Public Class PicklistValuesById
        Inherits Dictionary(Of Integer, PicklistValue)
    End Class
#End Region

#Region "Fields and properties"
    Private Const _tableName As String = "ME2PicklistValue"
    Public ReadOnly Property TableName As String
        Get
            Return _tableName
        End Get
    End Property
    ''' <summary>
    ''' Rebuilt on each Refresh. If two rows share a RecordId, Dictionary.Add throws, and the inner
    ''' catch in Refresh then reports the error and empties both collections.
    ''' </summary>
    Private _byId As New PicklistValuesById
    Public ReadOnly Property ById As PicklistValuesById
        Get
            Return _byId
        End Get
    End Property
    ''' <summary>
    ''' Id of the picklist row, used as the ListRecordId filter when values are loaded. Left at 0,
    ''' it matches only rows whose ListRecordId is 0, and IsValid rejects those, so the picklist
    ''' stays empty.
    ''' </summary>
    Private _recordId As Integer = 0
    Public Property RecordId As Integer
        Get
            Return _recordId
        End Get
        Private Set(value As Integer)
            _recordId = value
        End Set
    End Property
    Private _name As String = ""
    Public Property Name As String
        Get
            Return _name
        End Get
        Private Set(value As String)
            _name = value
        End Set
    End Property
#End Region
#Region "DB Columns - Picklist Values"
    ''' <summary>
    ''' Member names must equal the value table's column names; Refresh compares them ignoring case.
    ''' Renaming a member stops that column from being read.
    ''' </summary>
    Private Enum ColumnEnum
        RecordId
        ListRecordId
        Value
    End Enum
#End Region
#Region "Container members"
    ''' <summary>
    ''' The constructors are private, so picklists are made only through Create, which always loads
    ''' them.
    ''' </summary>
    Private Sub New()
        MyBase.New()
    End Sub
    Private Sub New(recordId As Integer, picklistName As String)
        MyBase.New()
        Me.RecordId = recordId
        Me.Name = picklistName
    End Sub
    ''' <summary>
    ''' Returns Nothing when the trimmed name is empty. For example, " Reasons " becomes "Reasons"
    ''' and is loaded at once, while "   " yields Nothing and no database query runs.
    ''' </summary>
    Public Shared Function Create(recordId As Integer, picklistName As String) As Picklist
        Dim pName As String = picklistName.Trim

        If pName.Length = 0 Then Return Nothing
        Dim tempPicklist As New Picklist(recordId, pName)
        tempPicklist.Refresh()
        Return tempPicklist
    End Function
    ''' <summary>
    ''' Both collections are cleared first, so a repeated call replaces the values instead of
    ''' appending to them.
    ''' </summary>
    Public Sub Refresh()
        Clear()
        Me.ById.Clear()
        ' Connect to the database
        Try
            Using thisDbConnection As New OleDb.OleDbConnection(GlobalData.MyRoot.Configuration.DbConfig.ConnectionString(Sfm800DbStructure.DbConfiguration.EDbType.EMainDatabase))
                Try
                    ' With RecordId 7 this builds SELECT * FROM [ME2PicklistValue] WHERE
                    ' [ListRecordId] = 7 ORDER BY [Value], so the list order follows the Value
                    ' column.
                    Dim dbQuery As String = String.Format("SELECT * FROM [{0}] WHERE [{1}] = {2} ORDER BY [{3}]", _
                                                          TableName, _
                                                          ColumnEnum.ListRecordId.ToString, _
                                                          RecordId, _
                                                          ColumnEnum.Value.ToString)
                    Using dbAdaptor As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter(dbQuery, thisDbConnection)
                        Using thisDbDataSet As New DataSet
                            Try
                                dbAdaptor.Fill(thisDbDataSet)

                                ' Each row starts from 0, 0 and an empty string. A column that is
                                ' missing or DBNull keeps its default, and IsValid then discards
                                ' the row.
                                For Each dr As DataRow In thisDbDataSet.Tables(0).Rows
                                    Dim recId As Integer = 0
                                    Dim listRecId As Integer = 0
                                    Dim pickValue As String = ""
                                    ' Get the data from each column
                                    For Each dc As DataColumn In thisDbDataSet.Tables(0).Columns
                                        ' Each column is matched to an enum member by name;
                                        ' columns with no matching member are ignored.
                                        For Each cEnum As ColumnEnum In [Enum].GetValues(GetType(ColumnEnum))
                                            If cEnum.ToString.Equals(dc.ColumnName, StringComparison.InvariantCultureIgnoreCase) Then
                                                Dim columnData As Object

                                                columnData = dr(dc)
                                                If Not columnData.Equals(DBNull.Value) Then
                                                    Select Case cEnum
                                                        Case ColumnEnum.RecordId
                                                            recId = CInt(columnData)
                                                        Case ColumnEnum.ListRecordId
                                                            listRecId = CInt(columnData)
                                                        Case ColumnEnum.Value
                                                            pickValue = columnData.ToString
                                                    End Select
                                                End If
                                            End If
                                        Next
                                    Next
                                    Dim pVal As New PicklistValue(recId, listRecId, pickValue)
                                    ' A row with a non-positive id, a non-positive list id or
                                    ' blank text is skipped without notice.
                                    If pVal.IsValid Then
                                        Me.Add(pVal)
                                        Me.ById.Add(pVal.RecordId, pVal)
                                    End If
                                Next
                            Catch ex As Exception
                                ' A failure part-way through the rows clears both the list and
                                ' ById, so no half-loaded picklist remains.
                                System.Windows.MessageBox.Show(ex.ToString)
                                Clear()
                                Me.ById.Clear()
                            End Try
                        End Using
                    End Using

                Catch ex As Exception
                    ' Errors from building the query or the adapter land here; only the list is
                    ' cleared, not ById.
                    System.Windows.MessageBox.Show(ex.ToString)
                    Clear()
                End Try
            End Using
        Catch ex As Exception
            System.Windows.MessageBox.Show(ex.ToString)
            ' Errors from opening the connection or reading the configuration land here; again
            ' only the list is cleared.
            Clear()
        End Try
    End Sub
#End Region
End Class
''' <summary>
''' Describes the ME2Picklist table to the membership code and builds Picklist objects from its
''' rows.
''' </summary>
Public Class Picklists
    Inherits List(Of Picklist)
    Implements Membership.Containers

#Region "Fields"
    Private Const _tableName As String = "ME2Picklist"
    ''' <summary>
    ''' Compared ignoring case against column captions in LoadFromDataRow; a column whose caption
    ''' differs is not read.
    ''' </summary>
    Private Enum ColumnEnum
        RecordId
        [Name]
    End Enum
    Public ReadOnly Property TableName As String Implements Membership.Containers.TableName
        Get
            Return _tableName
        End Get
    End Property
#End Region
#Region "IMembershipContainers methods"
    Private Sub New()
        MyBase.New()
    End Sub
    Public Shared Function Create() As Picklists
        Return New Picklists
    End Function
    Public ReadOnly Property RecordIdFieldName As String
        Get
            Return ColumnEnum.RecordId.ToString
        End Get
    End Property
    ''' <summary>
    ''' A fixed name, unlike IdFieldName, which comes from the RecordId enum member.
    ''' </summary>
    Public ReadOnly Property ContainerIdFieldName As String Implements Membership.Containers.ContainerIdFieldName
        Get
            Return "PicklistId"
        End Get
    End Property
    Public ReadOnly Property IdFieldName As String Implements Membership.Containers.IdFieldName
        Get
            Return RecordIdFieldName
        End Get
    End Property
    ''' <summary>
    ''' Only a Picklist instance counts; Nothing or any other type gives False.
    ''' </summary>
    Public Function IsValidContainer(container As Object) As Boolean Implements Membership.Containers.IsValidContainer
        If container Is Nothing Then Return False
        If TypeOf container Is Picklist Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Returns Nothing for a null row, a null column set or a blank name. A missing or non-numeric
    ''' RecordId stays 0, which gives a picklist with no values. Otherwise the picklist returned by
    ''' Create has already queried the database for its values.
    ''' </summary>
    Public Function LoadFromDataRow(dr As System.Data.DataRow, dcs As System.Data.DataColumnCollection) As Membership.Container Implements Membership.Containers.LoadFromDataRow
        If dr Is Nothing Then Return Nothing
        If dcs Is Nothing Then Return Nothing

        Dim recId As Integer = 0
        Dim recName As String = ""

        For Each dc As DataColumn In dcs
            Dim done As Boolean = False
            For Each cEnum As ColumnEnum In [Enum].GetValues(GetType(ColumnEnum))
                If cEnum.ToString.Equals(dc.Caption, StringComparison.InvariantCultureIgnoreCase) Then
                    Dim columnData As Object

                    columnData = dr(dc)
                    If Not IsDBNull(columnData) Then
                        Select Case cEnum
                            Case ColumnEnum.RecordId
                                If IsNumeric(columnData) Then recId = CInt(columnData)
                            Case ColumnEnum.Name
                                recName = columnData.ToString.Trim
                        End Select
                    End If
                End If
                If done Then Exit For
            Next
        Next

        Return Picklist.Create(recId, recName)
    End Function
#End Region
End Class
End Namespace
