Option Explicit On
Option Strict On

''' <summary>
''' Defines a day-point specific to machine event utilization.
''' </summary>
''' <remarks>
''' This is an abstract class that defines core behavior.
''' </remarks>
Public MustInherit Class MEvDataPoint
    Inherits ChtDataPoint

    'Initialize members
    Protected Sub New(ByVal r As MEvDataRecord, ByVal oShift As MEvShift)
        MyBase.New(r, oShift)
    End Sub
    Protected Sub New(ByVal r As MEvDataRecord, ByVal oShift As MEvShift, ByVal c As Cht7DayDataCategory)
        MyBase.New(r, oShift, c)
    End Sub


    ''' <summary>Reports whether or not the machine event is an exception.</summary>
    ''' <value>Logical flag indicating the status of the event (<b>Mandatory</b>)</value>
    ''' <remarks>This property may not be altered.</remarks>
    Public MustOverride ReadOnly Property IsException() As Boolean


    ''' <summary>Retrieves the machine event data record for this event.</summary>
    ''' <returns>Reference to the <see ref="MEvDataRecord"/> data record that is the base
    ''' for this event</returns>
    Public ReadOnly Property EvDataRecord() As MEvDataRecord
        Get
            ' Gives Nothing if the base record is not an MEvDataRecord. The members below use the
            ' result without checking it, so they would throw in that case.
            Return TryCast(DataRecord, MEvDataRecord)
        End Get
    End Property


    ''' <summary>Returns <b>true</b> if this point has unreported production data; <b>false</b> otherwise.</summary>
    Public ReadOnly Property HasUnreportedProductionData() As Boolean
        Get
            ' Once the point is marked as reported, this is always False. Before that it is True
            ' only when good or bad parts were counted this cycle, or when the identifier is a DNC
            ' file, even with both part counts at zero.
            If HasReportedProductionData Then
                'This point has already been reported so return false
            Else
                'Check for any detectable data
                If EvDataRecord.TotalPartsThisCycle > 0 OrElse _
                    EvDataRecord.BadPartsThisCycle > 0 OrElse _
                        EvDataRecord.IdentifierObjectTypeId = MEvConstants.EMEvIdentifierObjectTypeId.DncFile Then
                    Return True
                End If
            End If

            'No unreported data was found, return false
            Return False
        End Get
    End Property


    '''<summary><b>True</b> if this data point has already been reported.</summary>
    Private m_HasReportedProductionData As Boolean = False


    '''<summary><b>True</b> if this data point has already been reported.</summary>
    Private Property HasReportedProductionData() As Boolean
        Get
            Return m_HasReportedProductionData
        End Get
        Set(ByVal Value As Boolean)
            m_HasReportedProductionData = Value
        End Set
    End Property


    ''' <summary>Creates a <see cref="OEEUnreportedProductionData">new object to hold the production data</see>, 
    ''' which may them be used for reporting.</summary>
    ''' <returns>Reference to the new production data holder object</returns>
    ''' <remarks>Once reported, the object should be discarded.</remarks>
    Public Function GetUnreportedProductionData() As OEEUnreportedProductionData
        'Create the new object
        Dim oi As OEEUnreportedProductionData = OEEUnreportedProductionData.Create(Me)
        ' The point is marked as reported as soon as the holder exists, whether or not the holder
        ' is ever sent. Nothing in this class clears the mark, so HasUnreportedProductionData
        ' stays False from then on.
        UpdateHasReportedProductionData()

        'Return the object
        Return oi
    End Function


    ''' <summary>Retrieves an identifier object for this event.</summary>
    ''' <returns>Reference to a new <see ref="OEEIdentifier">identifier object</see></returns>
    Public Function GetIdentifier() As OEEIdentifier
        ' A new identifier object is created on every call; none is cached on the point.
        Return OEEIdentifier.Create(EvDataRecord)
    End Function


    '''<summary>This is the data item associated with this data point.</summary>
    Private m_DataItem As MEvDataItem = Nothing


    ''' <summary>Returns the data item used for this data point.</summary>
    ''' <returns>Reference to the <see ref="MEvDataItem">machine event data item object</see>
    ''' used for this data point</returns>
    Public ReadOnly Property DataItem() As MEvDataItem
        Get
            ' The item is looked up by data item number and cached. An unknown number leaves it
            ' Nothing, and the lookup is repeated on the next read.
            If m_DataItem Is Nothing Then
                m_DataItem = 
                    TryCast(MyData.MachineEventHandler.DataItems.ItemByDataItemNumber(EvDataRecord.DataItemNumber), MEvDataItem)
            End If
            Return m_DataItem
        End Get
    End Property


    ''' <summary>Updates values to show that this point has been reported as a production data point.</summary>
    Public Sub UpdateHasReportedProductionData()

        'Start tracking reported production for this point
        HasReportedProductionData = True

    End Sub


    ''' <summary>Retrieves the primary identifer key value (if any) for this data point.</summary>
    ''' <returns>A string value to identify an identifier object or <b>null</b> if the 
    ''' data point does not require an identifier object</returns>
    Public ReadOnly Property IdentifierValue() As String
        Get
            Return EvDataRecord.IdentifierValue
        End Get
    End Property


#Region " ActualProduction Seconds "

    ''' <summary>Holds the total seconds of actual production time.</summary>
    Private _actualProductionSecondsTotal As Double = 0


    ''' <summary>Holds the total seconds of actual production time that has been reported.</summary>
    Private _actualProductionSecondsReported As Double = 0


    ''' <summary>Holds the total seconds of non-production time that has been reported.</summary>
    Private _nonProductionSecondsReported As Double = 0


    ''' <summary>Returns or sets the total seconds of actual production time.</summary>
    Public Property ActualProductionSecondsTotal() As Double
        Get
            Return _actualProductionSecondsTotal
        End Get
        Private Set(ByVal value As Double)
            _actualProductionSecondsTotal = value
        End Set
    End Property


    ''' <summary>Returns or sets the total seconds of actual production time that is reported.</summary>
    Public Property ActualProductionSecondsReported() As Double
        Get
            Return _actualProductionSecondsReported
        End Get
        Private Set(ByVal value As Double)
            _actualProductionSecondsReported = value
        End Set
    End Property


    ''' <summary>Returns or sets the total seconds of actual non-production time that has been reported.</summary>
    Public Property NonProductionSecondsReported() As Double
        Get
            Return _nonProductionSecondsReported
        End Get
        Private Set(ByVal value As Double)
            _nonProductionSecondsReported = value
        End Set
    End Property


    ''' <summary>Adds actual production time to this point.</summary>
    ''' <param name="duration">Length of the added time</param>
    ''' <param name="baseRoleId">Primary utilization category id</param>
    ''' <param name="effectiveRoleId">Effective utilization category id</param>
    Public Sub AddActualProductionTime(ByVal duration As System.TimeSpan, _
            ByVal baseRoleId As MEvConstants.EMEvUtilizationRoleId, _
            ByVal effectiveRoleId As MEvConstants.EMEvUtilizationRoleId _
            )

        'Check if it is all actual production
        Select Case baseRoleId
            Case MEvConstants.EMEvUtilizationRoleId.Production
                ' Total counts time whose base role is Production, whatever the effective role is.
                ActualProductionSecondsTotal += duration.TotalSeconds
        End Select

        'Add the appropriate time to the value
        Select Case effectiveRoleId
            ' Every call adds the duration to exactly one of Reported or
            ' NonProductionSecondsReported. For example, 600 s with base Production and effective
            ' Information adds 600 to Total and 600 to NonProductionSecondsReported, and leaves
            ' Reported unchanged.
            Case MEvConstants.EMEvUtilizationRoleId.Production
                ActualProductionSecondsReported += duration.TotalSeconds

            Case Else
                NonProductionSecondsReported += duration.TotalSeconds

        End Select

    End Sub




#End Region

#Region " Nominal and Overrun Seconds "

    ''' <summary>Returns <b>true</b> if there is nominal production time for this point; <b>false</b> otherwise.</summary>
    Public ReadOnly Property HasNominalTime() As Boolean
        Get
            ' Zero or negative nominal time counts as none.
            Return NominalSeconds > 0
        End Get
    End Property


    ''' <summary>Returns the total seconds of nominal production time for this point.</summary>
    Public ReadOnly Property NominalSeconds() As Integer
        Get
            Return EvDataRecord.NominalProductionSeconds
        End Get
    End Property


    ''' <summary>Returns the total seconds of available nominal production time that has not been reported.</summary>
    Public ReadOnly Property UnusedNominalSeconds() As Double
        Get
            ' The result is clamped at zero. With 3600 nominal seconds, 3000 reported gives 600.
            ' 4000 reported gives 0 and makes HasOverrunNominalTime True. Exactly 3600 reported
            ' gives 0 with no overrun.
            If NominalSeconds > ActualProductionSecondsReported Then
                Return NominalSeconds - ActualProductionSecondsReported
            Else
                Return 0
            End If
        End Get
    End Property


    ''' <summary>Returns <b>true</b> if more production time has been reported than is available for this point; <b>false</b> otherwise.</summary>
    Public ReadOnly Property HasOverrunNominalTime() As Boolean
        Get
            Return ActualProductionSecondsReported > NominalSeconds
        End Get
    End Property


    ''' <summary>Tracks whether this point has already been counted as in overrun.</summary>
    Private HasCountedOverrun As Boolean = False

    ''' <summary>Handles updating overrun status for a data item page.</summary>
    ''' <param name="includeThisCycleInOverrunCount">Returns <b>true</b> if the overrun count should be adjusted
    ''' to include this page, <b>false</b> otherwise.</param>
    ''' <remarks>This procedure sets the overrun flag for the data point. It is expected to be 
    ''' called when this page is selected as in overrun. <paramref name="IncludeThisCycleInOverrunCount">includeThisCycleInOverrunCount</paramref>
    ''' returns with the desired count increment.</remarks>
    Public Sub UpdateHasCountedOverrun(ByRef includeThisCycleInOverrunCount As Boolean)
        ' The first call on a point answers True and every later call answers False, so the page
        ' adds to the overrun count at most once. The flag is private and nothing in this class
        ' resets it.
        If HasCountedOverrun Then
            'Do not count, it has already been counted
            includeThisCycleInOverrunCount = False
        Else
            'Count it (only possible once), keep track
            includeThisCycleInOverrunCount = True
            HasCountedOverrun = True
        End If
    End Sub

#End Region 'Nominal and Overrun Time

End Class 'MEvDataPoint
