''' <summary>
''' Extracts total parts, bad parts, a nominal production time and identifier data from one data
''' point's event record. Create returns an instance with zero counts and default identifier objects
''' when the point or its record is missing; otherwise the private constructor derives the values.
''' The nominal time is scaled by the share of actual production seconds already reported. All
''' setters are private, so the values are fixed once the instance is built.
''' </summary>
Public Class OEEUnreportedProductionData
#Region "Fields"
  Private _totalParts As Integer = 0
  Private _badParts As Integer = 0
  Private _nominalProductionTimeInSeconds As Integer
  ''' <summary>
  ''' These defaults are built from Nothing and remain in place when Create receives no data point
  ''' or no record.
  ''' </summary>
  Private _NcFile As OEEIdentifierNcFile = OEEIdentifierNcFile.Create(Nothing)
  Private _identifier As OEEIdentifier = OEEIdentifier.Create(Nothing)
#End Region

#Region "Constructors"
  Public Shared Function Create(dp As MEvDataPoint) As OEEUnreportedProductionData
    If dp Is Nothing Then
      Return New OEEUnreportedProductionData
    End If

    If dp.EvDataRecord Is Nothing Then
      Return New OEEUnreportedProductionData
    End If

    Return New OEEUnreportedProductionData(dp)
  End Function
  Private Sub New()
  End Sub

  ''' <summary>
  ''' Create only calls this constructor after checking that dp and dp.EvDataRecord are not Nothing.
  ''' </summary>
  Private Sub New(dp As MEvDataPoint)
    Dim evDataRecord = dp.EvDataRecord

    ' The parts and nominal time are set only when this cycle produced parts. Otherwise both stay
    ' 0.
    If evDataRecord.TotalPartsThisCycle > 0 Then
      TotalParts = evDataRecord.TotalPartsThisCycle
      ' When only part of the production seconds has been reported, the nominal time is scaled by
      ' that share. For example, 30 reported of 60 total with a nominal of 100 seconds gives 50.
      ' Math.Round rounds halves to the even number, so 2.5 becomes 2. A non-positive total or
      ' non-positive reported time gives 0.
      If dp.ActualProductionSecondsReported <> dp.ActualProductionSecondsTotal Then
        If dp.ActualProductionSecondsTotal > 0 Then
          If dp.ActualProductionSecondsReported > 0 Then
            NominalProductionTimeInSeconds = _
              Convert.ToInt32(Math.Round((dp.ActualProductionSecondsReported / dp.ActualProductionSecondsTotal) * evDataRecord.NominalProductionSeconds))
          Else
            NominalProductionTimeInSeconds = 0
          End If
        Else
          NominalProductionTimeInSeconds = 0
        End If
      Else
        NominalProductionTimeInSeconds = evDataRecord.NominalProductionSeconds
      End If
    End If

    ' Any nonzero value is copied, negative values included, whether or not TotalParts was set.
    If evDataRecord.BadPartsThisCycle <> 0 Then
      BadParts = evDataRecord.BadPartsThisCycle
    End If

    ' The identifier must be set first, because NcFile is derived from it.
    Me.Identifier = OEEIdentifier.Create(evDataRecord)
    Me.NcFile = Me.Identifier.ToNcFile
  End Sub

#End Region

#Region "Properties"
  Public Property TotalParts As Integer
    Get
      Return _totalParts
    End Get
    Private Set(value As Integer)
      _totalParts = value
    End Set
  End Property

  Public Property BadParts As Integer
    Get
      Return _badParts
    End Get
    Private Set(value As Integer)
      _badParts = value
    End Set
  End Property

  Public Property NominalProductionTimeInSeconds As Integer
    Get
      Return _nominalProductionTimeInSeconds
    End Get
    Private Set(value As Integer)
      _nominalProductionTimeInSeconds = value
    End Set
  End Property

  Public Property NcFile As OEEIdentifierNcFile
    Get
      Return _NcFile
    End Get
    Private Set(value As OEEIdentifierNcFile)
      _NcFile = value
    End Set
  End Property

  Public Property Identifier As OEEIdentifier
    Get
      Return _identifier
    End Get
    Private Set(value As OEEIdentifier)
      _identifier = value
    End Set
  End Property
#End Region

End Class
