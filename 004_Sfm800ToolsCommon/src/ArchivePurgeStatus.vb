''' <summary>
''' Run counters of one archive or purge job: how many records it must process, how many it has
''' archived and purged so far, and when processing started. ChartParameters' GetMessage*
''' functions turn them into progress lines with a share done and an estimated time remaining.
''' </summary>
Public Class ArchivePurgeStatus

    Private m_lngRecordsToProcess As Long = 0
    Private m_lngArchivedRecordsCount As Long = 0
    Private m_lngPurgedRecordsCount As Long = 0
    Private m_dtmProcessingStartTime As DateTime = DateTime.MinValue

    Public Property RecordsToProcess() As Long
        Get
            Return m_lngRecordsToProcess
        End Get
        Set(ByVal value As Long)
            m_lngRecordsToProcess = value
        End Set
    End Property

    Public Property ArchivedRecordsCount() As Long
        Get
            Return m_lngArchivedRecordsCount
        End Get
        Set(ByVal value As Long)
            m_lngArchivedRecordsCount = value
        End Set
    End Property

    Public Property PurgedRecordsCount() As Long
        Get
            Return m_lngPurgedRecordsCount
        End Get
        Set(ByVal value As Long)
            m_lngPurgedRecordsCount = value
        End Set
    End Property

    Public Property ProcessingStartTime() As DateTime
        Get
            Return m_dtmProcessingStartTime
        End Get
        Set(ByVal value As DateTime)
            m_dtmProcessingStartTime = value
        End Set
    End Property

End Class
