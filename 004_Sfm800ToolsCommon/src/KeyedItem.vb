''' <summary>
''' Abstract base that gives each derived item a text key of the form prefix:id. The derived class
''' supplies the id and the type, and the type picks the prefix. For example, an MEvStateValue with
''' id 12 has the key "MEVSTV:12", while an unlisted type such as Unknown gives "Undefined type
''' 0:12".
''' </summary>
Public MustInherit Class KeyedItem
    ''' <summary>
    ''' identifier for the record within the specdific zone
    ''' </summary>
    Public MustOverride ReadOnly Property KeyedItemId As Integer

    Public Enum EKeyedItemType
        Unknown
        MEvSessionList = 1
        MEvStateList = 2
        MEvSessionValue = 3
        MEvStateValue = 4
        ''' <summary>
        ''' Takes the value 5, following MEvStateValue = 4. Unknown is 0.
        ''' </summary>
        MEvDataItem
    End Enum
    ''' <summary>
    ''' identifies the zone associated with the record
    ''' </summary>
    Public MustOverride ReadOnly Property KeyedItemType As EKeyedItemType
    Public ReadOnly Property KeyedItemPrefix As String
        Get
            Select Case Me.KeyedItemType
                Case EKeyedItemType.MEvSessionList
                    Return "MEVSNL"
                Case EKeyedItemType.MEvSessionValue
                    Return "MEVSNV"
                Case EKeyedItemType.MEvStateList
                    Return "MEVSTL"
                Case EKeyedItemType.MEvStateValue
                    Return "MEVSTV"
                Case EKeyedItemType.MEvDataItem
                    Return "ME2DI"
                Case Else
                    Return "Undefined type " & CInt(Me.KeyedItemType)
            End Select
        End Get
    End Property

    Public ReadOnly Property KeyValue As String
        Get
            Return KeyedItemPrefix & ":" & KeyedItemId
        End Get
    End Property

    Public Shared Function ItemFromKey(ByVal strkey As String) As KeyedItem
        Try
            Throw New [SystemException]("Not implemented")
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
        Return Nothing
    End Function
End Class
