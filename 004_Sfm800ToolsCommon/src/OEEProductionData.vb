''' <summary>
''' Totals production data from a set of chart data points. Create walks the points, and each
''' MEvSessionDataPoint with unreported data adds its part counts and nominal production time. That
''' point also supplies its NC file and identifier and is then told its data has been reported.
''' Points without unreported data only replace the identifier. Counts accumulate, while the last
''' contributing point's identifier and file win. A Nothing point set leaves every default in place.
''' </summary>
Public Class OEEProductionData


#Region "Constructors"
    Private Sub New()
    End Sub
    Private Sub New( _
        ByVal bdps As ChtDataPoints, _
        ByVal enmUtilizationRoleId As MEvConstants.EMEvUtilizationRoleId _
        )
        If bdps IsNot Nothing Then
            Me.UpdateProductionData(bdps, enmUtilizationRoleId)
        End If
    End Sub
    Public Shared Function Create( _
        ByVal bdps As ChtDataPoints, _
        ByVal enmUtilizationRoleId As MEvConstants.EMEvUtilizationRoleId _
        ) As OEEProductionData
        Return New OEEProductionData(bdps, enmUtilizationRoleId)
    End Function
    Private Sub UpdateProductionData( _
        ByVal bdps As ChtDataPoints, _
        ByVal enmUtilizationRoleId As MEvConstants.EMEvUtilizationRoleId _
        )
        ' TryCast yields Nothing for points of any other type, and the per-point overload skips
        ' them.
        For Each pt As ChtDataPoint In bdps.Points
            Me.UpdateProductionData(TryCast(pt, MEvSessionDataPoint), enmUtilizationRoleId)
        Next
    End Sub
    Private Sub UpdateProductionData( _
        ByVal sdp As MEvSessionDataPoint, _
        ByVal enmUtilizationRoleId As MEvConstants.EMEvUtilizationRoleId _
        )
        If sdp Is Nothing Then
            Return
        End If
        If sdp.HasUnreportedProductionData Then
            ' NcFile changes only on this branch, so a later point without unreported data can
            ' change Identifier while NcFile keeps an earlier file.
            Me.UpdateProductionData(sdp.GetUnreportedProductionData())
            sdp.UpdateHasReportedProductionData()
        Else
            Me.Identifier = sdp.GetIdentifier()
        End If
    End Sub
    Private Sub UpdateProductionData( _
            ByVal upd As OEEUnreportedProductionData _
            )
        If upd Is Nothing Then
            Return
        End If
        ' Example: a point reporting 10 parts with 2 bad, then one with 5 and 1 bad, leaves
        ' TotalParts 15 and BadParts 3.
        Me.TotalParts = Me.TotalParts + upd.TotalParts
        Me.BadParts = Me.BadParts + upd.BadParts
        ' A sum of the reported nominal production times, not a per-part value.
        Me.NominalCycleTimeInSeconds = Me.NominalCycleTimeInSeconds + upd.NominalProductionTimeInSeconds
        Me.NcFile = upd.NcFile
        Me.Identifier = upd.Identifier
    End Sub
#End Region

#Region "TotalParts"
    Private _totalParts As Integer = 0
    Public Property TotalParts() As Integer
        Get
            Return _totalParts
        End Get
        Private Set(ByVal value As Integer)
            _totalParts = value
        End Set
    End Property
#End Region

#Region "BadParts"
    Private _badParts As Integer = 0
    Public Property BadParts() As Integer
        Get
            Return _badParts
        End Get
        Private Set(ByVal value As Integer)
            _badParts = value
        End Set
    End Property
#End Region

#Region "Identifier"
    ''' <summary>
    ''' Starts as an empty identifier (HasIdentifier False) rather than Nothing until a point
    ''' supplies one.
    ''' </summary>
    Private _Identifier As OEEIdentifier = OEEIdentifier.Create(Nothing)
    Public Property Identifier() As OEEIdentifier
        Get
            Return _Identifier
        End Get
        Private Set(ByVal value As OEEIdentifier)
            _Identifier = value
        End Set
    End Property
#End Region

#Region "Nc File"
    ''' <summary>
    ''' Wraps Nothing, so Id, Name and Version read 0, an empty string and 0 until a point supplies
    ''' a file.
    ''' </summary>
    Private _NcFile As OEEIdentifierNcFile = OEEIdentifierNcFile.Create(Nothing)
    Public Property NcFile() As OEEIdentifierNcFile
        Get
            Return _NcFile
        End Get
        Private Set(ByVal value As OEEIdentifierNcFile)
            _NcFile = value
        End Set
    End Property
#End Region

#Region "NominalCycleTimeInSeconds"
    Private _nominalCycleTimeInSeconds As Integer = 0
    Public Property NominalCycleTimeInSeconds() As Integer
        Get
            Return _nominalCycleTimeInSeconds
        End Get
        Private Set(ByVal value As Integer)
            _nominalCycleTimeInSeconds = value
        End Set
    End Property
#End Region

End Class
