' Builds the SQL select list that fetches the earliest and latest timestamp of an item's event
' records, then turns the reader row back into a date range with a session count. SQLFieldList
' emits one aggregate expression per EDateRangeField member, aliased by the member's name.
' FetchData maps result columns back to members by parsing those same names, so the enum is the
' contract between query and reader. FetchData returns a valid range only when a row carries both
' bounds; otherwise it falls back to CreateInvalid.
Imports System.Data.OleDb
Imports Sfm800DbStructure

Public Class MEvDateRange

#Region "Embedded Classes"

    ''' <summary>
    ''' Pairs an SQL aggregate function with the column it applies to; Create is the only way to
    ''' build one and refuses blanks, which lets SQLFieldList skip a member with no mapping.
    ''' </summary>
    Private Class FieldListComponents

    #Region "Private Data"

        Private _functionName As String = ""
        Private _fieldName As String = ""

    #End Region

    #Region "Construction/Destruction"

        Private Sub New()
            ' Default for object property initialization.
        End Sub

        Protected Sub New(ByVal functionName As String, ByVal fieldName As String)
            MyBase.New()

            Me.FunctionName = functionName
            Me.FieldName = fieldName
        End Sub

        ''' <summary>
        ''' Empty or whitespace-only inputs yield Nothing; the trim is used only for that check, and
        ''' the untrimmed originals are what get stored.
        ''' </summary>
        Public Shared Function Create(ByVal functionName As String, ByVal fieldName As String) As FieldListComponents
            Dim strFunction As String = functionName.Trim()
            Dim strField As String = fieldName.Trim()
            If strFunction.Length = 0 OrElse strField.Length = 0 Then Return Nothing

            Return New FieldListComponents(functionName, fieldName)
        End Function

    #End Region

    #Region "Public Properties"

        Public Property FunctionName() As String
            Get
                Return _functionName
            End Get
            Private Set(ByVal value As String)
                _functionName = value
            End Set
        End Property

        Public Property FieldName() As String
            Get
                Return _fieldName
            End Get
            Private Set(ByVal value As String)
                _fieldName = value
            End Set
        End Property

    #End Region

    End Class

    ''' <summary>
    ''' Member names double as column aliases in the generated SQL and are parsed back from column
    ''' names in FetchData, so renaming a member changes both sides.
    ''' </summary>
    Private Enum EDateRangeField
        Earliest
        Latest
    End Enum

#End Region

#Region "Private Data"

    Private _dataItem As MEvDataItem = Nothing
    Private _machineTool As MachineToolBase
    Private _sessionCount As Integer = 0
    Private _beginDate As DateTime = Date.Today
    Private _endDate As DateTime = Date.Today

#End Region

#Region "Construction/Destruction"

    Private Sub New()
        MyBase.New()

        ' Default for object property initialization.
    End Sub

    Protected Sub New(ByVal di As MEvDataItem, ByVal mtb As MachineToolBase, ByVal beginDate As DateTime, ByVal endDate As DateTime, ByVal sessionCount As Integer)
        MyBase.New()
        Me.DataItem = di
        Me.MachineTool = mtb
        Me.BeginDate = beginDate
        Me.EndDate = endDate
        Me.SessionCount = sessionCount
    End Sub

#End Region

#Region "Public Properties"

    Public Property DataItem() As MEvDataItem
        Get
            Return _dataItem
        End Get
        Private Set(ByVal value As MEvDataItem)
            _dataItem = value
        End Set
    End Property

    Public Property MachineTool() As MachineToolBase
        Get
            Return _machineTool
        End Get
        Private Set(ByVal value As MachineToolBase)
            _machineTool = value
        End Set
    End Property

    Public Property SessionCount() As Integer
        Get
            Return _sessionCount
        End Get
        Private Set(ByVal value As Integer)
            ' Negative counts are clamped, so a value of -3 is stored as 0.
            If value >= 0 Then
                _sessionCount = value
            Else
                _sessionCount = 0
            End If
        End Set
    End Property

    Public Property BeginDate() As DateTime
        Get
            Return _beginDate
        End Get
        Private Set(ByVal value As DateTime)
            _beginDate = value
        End Set
    End Property

    Public Property EndDate() As DateTime
        Get
            Return _endDate
        End Get
        Private Set(ByVal value As DateTime)
            _endDate = value
        End Set
    End Property

#End Region

#Region "Public Methods"

    Friend Shared Function CreateValid(ByVal di As MEvDataItem, ByVal mtb As MachineToolBase, ByVal beginDate As DateTime, ByVal endDate As DateTime, ByVal sessionCount As Integer) As MEvDateRange
        Return New MEvDateRange(di, mtb, beginDate, endDate, sessionCount)
    End Function

    Friend Shared Function CreateInvalid(ByVal di As MEvDataItem, ByVal mtb As MachineToolBase) As MEvDateRange
        ' Stands for a range with no usable bounds: both dates are today's date and the session
        ' count is zero, whatever count the caller holds.
        Return New MEvDateRange(di, mtb, Date.Today, Date.Today, 0)
    End Function

    Friend Shared Function SQLFieldList() As String

        Dim sql As String = ""

        ' Members are visited in declaration order, giving MIN(delimited DateTimeStamp) AS
        ' delimited Earliest, MAX(delimited DateTimeStamp) AS delimited Latest, with a separator
        ' only between entries.
        For Each e As EDateRangeField In System.Enum.GetValues(GetType(EDateRangeField))
            Dim components As FieldListComponents = GetFieldListComponents(e)
            If components IsNot Nothing Then
                If sql.Length > 0 Then sql &= ", "
                sql &= String.Concat(components.FunctionName, "(", Common.SQLDelimit(components.FieldName), ") AS ", Common.SQLDelimit(e.ToString()))
            End If
        Next

        Return sql
    End Function

    Private Shared Function GetFieldListComponents(ByVal e As EDateRangeField) As FieldListComponents
        Dim functionName As String = ""
        ' A member with no case here keeps an empty function name, so Create returns Nothing and
        ' the member is left out of the field list.
        Select Case e
            Case EDateRangeField.Earliest
                functionName = "MIN"
            Case EDateRangeField.Latest
                functionName = "MAX"
        End Select
        Return FieldListComponents.Create(functionName, MEvDataRecord.EFieldId.DateTimeStamp.ToString())
    End Function

    Public Shared Function FetchData(ByVal di As MEvDataItem, ByVal mtb As MachineToolBase, ByVal sessionCount As Integer, ByVal r As OleDbDataReader) As MEvDateRange
        If r Is Nothing Then Return Nothing
        If Not r.HasRows Then Return Nothing

        ' Rows are read until one supplies both bounds; that first complete row wins and later
        ' rows are not read.
        While r.Read()
            ' These defaults are overwritten whenever both flags end up true, so they never reach
            ' a returned range.
            Dim earliestDate As DateTime = Date.Today
            Dim latestDate As DateTime = earliestDate.AddDays(1)

            Dim byBeginDate As Boolean = False
            Dim byEndDate As Boolean = False

            For fieldIndex As Integer = 0 To r.FieldCount - 1
                Dim fieldName As String = r.GetName(fieldIndex)
                ' Enum.Parse is case-insensitive here and throws for a column name matching no
                ' member, and GetDateTime throws on a NULL value such as MIN over no records. Both
                ' land in the Catch before the flag is set, so that bound counts as missing.
                Try
                    Dim e As EDateRangeField = System.Enum.Parse(GetType(EDateRangeField), fieldName, True)
                    Select Case e
                        Case EDateRangeField.Earliest
                            earliestDate = r.GetDateTime(fieldIndex)
                            byBeginDate = True
                        Case EDateRangeField.Latest
                            latestDate = r.GetDateTime(fieldIndex)
                            byEndDate = True
                    End Select
                Catch ex As Exception
                    ' Ignore any record fields that don't map to the enumeration.
                End Try
            Next

            If byBeginDate And byEndDate Then
                Return CreateValid(di, mtb, earliestDate, latestDate, sessionCount)
            End If
        End While

        ' Reached when the reader has rows but none of them supplied both bounds.
        Return CreateInvalid(di, mtb)
    End Function

#End Region

End Class
