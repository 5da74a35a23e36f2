' Holds one boundary of a query period, either a start or an end, as a date with an optional time
' of day, and turns it into SQL comparison fragments against machine-event record fields.
' Instances come only from the Create functions. CreateNone marks an absent boundary: its
' DateTimeStamp yields DateTime.MinValue and both clause builders throw. DateTimeStamp is the
' single value the clause builders compare against, and its handling of date-only end boundaries
' makes a "<=" comparison cover the whole end day.
Imports Sfm800DbStructure
Imports Sfm800ToolsCommon.MEvDataRecord
Imports Sfm800ToolsCommon.MEvConstants

Public Class MEvStartEndDateTime
#Region "Object Creation"

    Public Shared Function CreateNone() As MEvStartEndDateTime
        Return New MEvStartEndDateTime
    End Function

    ''' <summary>
    ''' Drops the time of day and leaves HasTimeStamp False, so DateTimeStamp later applies the
    ''' date-only rules.
    ''' </summary>
    Public Shared Function CreateDateOnly(ByVal typeId As ETypeId, ByVal dateStamp As System.DateTime) As MEvStartEndDateTime
        Return New MEvStartEndDateTime(typeId, dateStamp.Date)
    End Function

    Public Shared Function CreateDateTime(ByVal typeid As ETypeId, _
                                                 ByVal dateStamp As System.DateTime, _
                                                 ByVal timeStamp As System.TimeSpan) As MEvStartEndDateTime
        Return New MEvStartEndDateTime(typeid, dateStamp.Date, timeStamp)
    End Function
    ''' <summary>
    ''' Splits a full DateTime into its date and TimeOfDay, so DateTimeStamp reproduces the same
    ''' instant.
    ''' </summary>
    Public Shared Function CreateDateTime(ByVal typeid As ETypeId, _
                                                 ByVal dateTimeStamp As System.DateTime) As MEvStartEndDateTime
        Return New MEvStartEndDateTime(typeid, dateTimeStamp.Date, dateTimeStamp.TimeOfDay)
    End Function
    Public Enum ETypeId
        Start
        [End]
    End Enum

    ''' <summary>
    ''' Leaves every field at its declared default (Start, MinValue, zero time) with Exists False.
    ''' </summary>
    Private Sub New()
        Exists = False
    End Sub

    Private Sub New(ByVal typeId As ETypeId, ByVal dateStamp As System.DateTime)
        Me.TypeId = typeId
        Me.DateStamp = dateStamp.Date
        Exists = True
    End Sub

    Private Sub New(ByVal typeId As ETypeId, _
                 ByVal dateStamp As System.DateTime, _
                 ByVal timeStamp As System.TimeSpan)
        Me.TypeId = typeId
        Me.DateStamp = dateStamp.Date
        HasTimeStamp = True
        Me.TimeStamp = timeStamp
        Exists = True
    End Sub

    ''' <summary>
    ''' These defaults describe the "none" state; each constructor overwrites only the values it is
    ''' given.
    ''' </summary>
    Private _exists As Boolean = False
    Private _typeId As ETypeId = ETypeId.Start
    Private _dateStamp As System.DateTime = System.DateTime.MinValue
    Private _hasTimeStamp As Boolean = False
    Private _timeStamp As System.TimeSpan = System.TimeSpan.Zero

    Public Property Exists As Boolean
        Get
            Return _exists
        End Get
        Private Set(ByVal value As Boolean)
            _exists = value
        End Set
    End Property

    Public Property TypeId As ETypeId
        Get
            Return _typeId
        End Get
        Private Set(ByVal value As ETypeId)
            _typeId = value
        End Set
    End Property
    Public Property DateStamp As System.DateTime
        Get
            Return _dateStamp
        End Get
        Private Set(ByVal value As System.DateTime)
            _dateStamp = value
        End Set
    End Property

    Public Property HasTimeStamp As Boolean
        Get
            Return _hasTimeStamp
        End Get
        Private Set(ByVal value As Boolean)
            _hasTimeStamp = value
        End Set
    End Property
    Public Property TimeStamp As System.TimeSpan
        Get
            Return _timeStamp
        End Get
        Private Set(ByVal value As System.TimeSpan)
            _timeStamp = value
        End Set
    End Property
#End Region
#Region "Properties"
    ''' <summary>
    ''' With a time given, returns the date plus that time. A date-only End returns midnight of the
    ''' following day: an end on day D with no time yields D+1 00:00, so a "&lt;=" clause includes
    ''' all of day D. A date-only Start returns midnight of its own day.
    ''' </summary>
    Public ReadOnly Property DateTimeStamp As System.DateTime
        Get
            If Exists Then
                If Me.HasTimeStamp Then
                    Return Me.DateStamp.Add(Me.TimeStamp)
                ElseIf Me.TypeId = ETypeId.End Then
                    Return Me.DateStamp.AddDays(1)
                Else
                    Return Me.DateStamp
                End If
            Else
                Return System.DateTime.MinValue
            End If
        End Get
    End Property
#End Region
#Region "Query Clause Creation Functions"
    Public Enum EStartClauseTypeId
        AfterDateTimeStamp
        BeforeDateTimeStamp
        IncrementalAfterDateTimeStamp
    End Enum

    Public Enum EEndClauseTypeId
        BeforeIdleTimeStartTime
        BeforeDateTimeStamp
        BeforeElapsedTimeStartTime
    End Enum

    ''' <summary>
    ''' Only valid on a Start boundary; an End boundary or an unlisted clause type raises
    ''' InvalidOperationException. After and IncrementalAfter both give "&gt;=" and Before gives
    ''' "&lt;=". The result is the delimited DateTimeStamp field name, the operator and the SQL
    ''' literal of DateTimeStamp, joined with no spaces.
    ''' </summary>
    Public Function GetQueryClauseStartTime(ByVal clauseType As EStartClauseTypeId) As String
        If Not Exists Then
            Throw New System.InvalidOperationException("DateTime value does not exists, cannot create query clause")
        End If
        Dim strOPerand As String = "="
        If Me.TypeId = ETypeId.Start Then
            Select Case clauseType
                Case EStartClauseTypeId.AfterDateTimeStamp
                    strOPerand = ">="
                Case EStartClauseTypeId.BeforeDateTimeStamp
                    strOPerand = "<="
                Case EStartClauseTypeId.IncrementalAfterDateTimeStamp
                    strOPerand = ">="
                Case Else
                    Throw New System.InvalidOperationException(String.Format("clause Type Id = '{0}' invalid for this function", clauseType.ToString))
            End Select
            Return Sfm800DbStructure.Common.SQLDelimit(EFieldId.DateTimeStamp.ToString) & strOPerand & Sfm800DbStructure.Common.SQLDateTime(Me.DateTimeStamp)
        Else
            Throw New System.InvalidOperationException(String.Format("Type Id = '{0}' invalid for this function", Me.TypeId.ToString))
        End If
    End Function

    ''' <summary>
    ''' Only valid on an End boundary. The operator is always "&lt;=", and only the compared field
    ''' varies with clauseType, as chosen by EndClauseTypeIdToFieldName.
    ''' </summary>
    Public Function GetQueryClauseEndTime(ByVal clauseType As EEndClauseTypeId) As String
        If Not Exists Then
            Throw New System.InvalidOperationException("DateTime value does not exists, cannot create query clause")
        End If
        If Me.TypeId = ETypeId.End Then
            Try
                Return Sfm800DbStructure.Common.SQLDelimit(EndClauseTypeIdToFieldName(clauseType)) & "<=" & Sfm800DbStructure.Common.SQLDateTime(Me.DateTimeStamp)
            Catch ex As Exception
                Throw ex
            End Try
        Else
            'throw a usefull exception
            Throw New System.InvalidOperationException(String.Format("Type Id = '{0}' invalid for this function", Me.TypeId.ToString))
        End If
    End Function
    ''' <summary>
    ''' Maps each end clause type to the record field it compares, e.g. BeforeIdleTimeStartTime to
    ''' IdleTimeStartTime. A value outside the enum raises InvalidOperationException.
    ''' </summary>
    Private Function EndClauseTypeIdToFieldName(ByVal clauseType As EEndClauseTypeId) As String
        Dim fieldId As MEvDataRecord.EFieldId = MEvDataRecord.EFieldId.Id
        Select Case clauseType
            Case EEndClauseTypeId.BeforeDateTimeStamp
                fieldId = MEvDataRecord.EFieldId.DateTimeStamp
            Case EEndClauseTypeId.BeforeElapsedTimeStartTime
                fieldId = MEvDataRecord.EFieldId.ElapsedTimeStartTime
            Case EEndClauseTypeId.BeforeIdleTimeStartTime
                fieldId = MEvDataRecord.EFieldId.IdleTimeStartTime
            Case Else
                Throw New System.InvalidOperationException(String.Format("clause Type Id = '{0}' invalid for this function", clauseType.ToString))
        End Select
        Return fieldId.ToString
    End Function
#End Region
End Class
