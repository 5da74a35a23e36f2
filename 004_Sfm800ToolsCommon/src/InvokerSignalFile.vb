''' <summary>
''' Keeps a status signal in an XML file that is read once and then rewritten as the work
''' progresses. Create trims the name and returns an instance only when the file exists, loads, has
''' a SfmChartExecutionSignal root in any case and passes IsValid; every failure or exception yields
''' Nothing. Update sets the status and description, optionally with a remembered prefix, and calls
''' ToXML to rewrite the whole file either on every call or once a second has passed. ToXML writes
''' one element per ESignalDataFieldId in the form FromXMLParse reads back.
''' </summary>
Public Class InvokerSignalFile
    ''' <summary>
    ''' Any mode other than Always2 saves only when at least one second has passed since the last
    ''' recorded update. The in-memory status still changes when no save happens.
    ''' </summary>
    Public Enum EUpdateMode
        AfterElapsedTime
        Always2
    End Enum
    ''' <summary>
    ''' Completed is -1 and the other values run from 0 to 3.
    ''' </summary>
    Public Enum EAutoProcessSignalStatusId
        Created
        Started
        ExecutingDBQuery
        Processing
        Completed = -1
    End Enum
    ''' <summary>
    ''' Clear and Update both drop the current prefix for this call, and Use keeps it. Update also
    ''' stores this call's description as the prefix for later calls.
    ''' </summary>
    Public Enum EPrefixTypeId
        Clear
        Use
        Update
    End Enum

    ''' <summary>
    ''' Each name is also an XML element name, and ToXML writes the elements in this order.
    ''' </summary>
    Private Enum ESignalDataFieldId
        SignalId
        HasMachine
        MachineId
        MachineName
        InvocationTimestamp
        StatusId
        UpdateTimestamp
        StatusDescription
    End Enum

    ''' <summary>
    ''' Private, so instances come only from Create, always from a file that has been read.
    ''' </summary>
    Private Sub New()
    End Sub

#Region " static constructor "

    ''' <summary>
    ''' static constructor
    ''' </summary>
    Public Shared Function Create(ByVal rawFilename As String, ByVal dtmNow As DateTime) As InvokerSignalFile
        ' A Nothing rawFilename throws in Trim and is caught here, returning Nothing like any
        ' other failure.
        Try
            Dim strFilename = rawFilename.Trim
            If strFilename.Length > 0 Then
                Dim oResult As New InvokerSignalFile
                If oResult.FromXML(strFilename, dtmNow) Then
                    Return oResult
                End If
            End If
        Catch ex As Exception
            'fall thru
        End Try
        Return Nothing
    End Function
#End Region
#Region " reading "
    Private Const m_strcRootElement As String = "SfmChartExecutionSignal"

    Protected Function FromXML(ByVal filename As String, ByVal dtmNow As DateTime) As Boolean
        Dim oDoc As XDocument = FromXMLOpenDocument(filename)
        If oDoc Is Nothing Then
            Return False
        Else
            ' An XDocument has at most one root element, so this checks only that root's name.
            For Each oElement In oDoc.Elements
                If oElement.Name.ToString.Equals(m_strcRootElement, StringComparison.InvariantCultureIgnoreCase) Then
                    ' Filename is set before parsing because IsValid rejects an empty Filename.
                    Me.Filename = filename
                    Return FromXMLParse(oElement, dtmNow)
                End If
            Next
            Return False
        End If
    End Function

    Private Function FromXMLOpenDocument(ByVal filename As String) As XDocument
        ' A missing or unreadable file gives Nothing instead of an exception.
        If My.Computer.FileSystem.FileExists(filename) Then
            Try
                Return XDocument.Load(filename)
            Catch ex As Exception
                'fall thru
            End Try
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Elements are matched to ESignalDataFieldId ignoring case. Unknown ones are ignored,
    ''' missing ones keep their defaults, and a repeated element overwrites the earlier value.
    ''' HasMachine also reads "1", as ToXML writes it. Unparseable values fall back: HasMachine to
    ''' False, ids to 0, StatusId to Created and timestamps to dtmNow.
    ''' </summary>
    Private Function FromXMLParse(ByVal root As XElement, ByVal dtmNow As DateTime) As Boolean
        Dim blnHasMachine As Boolean = True
        Dim dtmTimestamp As DateTime = Nothing
        Dim intId As Integer = 0

        For Each oElement In root.Elements
            Dim strElementName = oElement.Name.ToString
            For Each eValue As ESignalDataFieldId In [Enum].GetValues(GetType(ESignalDataFieldId))
                If eValue.ToString.Equals(strElementName, StringComparison.InvariantCultureIgnoreCase) Then
                    Select Case eValue
                        Case ESignalDataFieldId.HasMachine
                            If Boolean.TryParse(oElement.Value, blnHasMachine) Then
                                Me.HasMachine = blnHasMachine
                            Else
                                ' E.g. "true" and "False" go through TryParse, " 1 " gives True
                                ' after trimming, and "yes" gives False.
                                Me.HasMachine = (oElement.Value.Trim = "1")
                            End If
                        Case ESignalDataFieldId.InvocationTimestamp
                            If DateTime.TryParse(oElement.Value, dtmTimestamp) Then
                                Me.InvocationTimestamp = dtmTimestamp
                            Else
                                Me.InvocationTimestamp = dtmNow
                            End If
                        Case ESignalDataFieldId.MachineId
                            If Integer.TryParse(oElement.Value, intId) Then
                                Me.MachineId = intId
                            Else
                                Me.MachineId = 0
                            End If
                        Case ESignalDataFieldId.MachineName
                            Me.MachineName = oElement.Value.Trim
                        Case ESignalDataFieldId.SignalId
                            If Integer.TryParse(oElement.Value, intId) Then
                                Me.SignalId = intId
                            Else
                                Me.SignalId = 0
                            End If
                        Case ESignalDataFieldId.StatusDescription
                            Me.StatusDescription = oElement.Value.Trim
                        Case ESignalDataFieldId.StatusId
                            Try
                                ' Enum.Parse accepts the name or the number, with names matched
                                ' case-sensitively. A number outside the defined values is
                                ' accepted as it is, while empty or other text falls back to
                                ' Created.
                                Me.StatusId = CType([Enum].Parse(GetType(EAutoProcessSignalStatusId), oElement.Value), EAutoProcessSignalStatusId)
                            Catch ex As Exception
                                Me.StatusId = EAutoProcessSignalStatusId.Created
                            End Try
                        Case ESignalDataFieldId.UpdateTimestamp
                            If DateTime.TryParse(oElement.Value, dtmTimestamp) Then
                                Me.UpdateTimestamp = dtmTimestamp
                            Else
                                Me.UpdateTimestamp = dtmNow
                            End If
                    End Select
                End If
            Next
        Next
        ' When HasMachine is False only Filename is checked, so a file without machine details is
        ' valid.
        Return IsValid()
    End Function
#End Region
#Region " writing "
    Private Function IsValid() As Boolean
        If Me.Filename.Length = 0 Then Return False
        If Me.HasMachine Then
            If Me.MachineId = 0 Then Return False
            If Me.MachineName.Trim.Length = 0 Then Return False
        End If
        Return True
    End Function

    Private _hasMachine As Boolean = False
    Public Property HasMachine As Boolean
        Get
            Return _hasMachine
        End Get
        Private Set(ByVal value As Boolean)
            _hasMachine = value
        End Set
    End Property

    Private _invocationTimestamp As DateTime = Nothing
    ''' <summary>
    ''' the timestamp of the signal invocation
    ''' </summary>
    Public Property InvocationTimestamp As DateTime
        Get
            Return _invocationTimestamp
        End Get
        Private Set(ByVal value As DateTime)
            _invocationTimestamp = value
        End Set
    End Property

    Private _MachineId As Integer = 0
    Public Property MachineId As Integer
        Get
            Return _MachineId
        End Get
        Private Set(ByVal value As Integer)
            _MachineId = value
        End Set
    End Property

    Private _MachineName As String = ""
    Public Property MachineName As String
        Get
            Return _MachineName
        End Get
        Private Set(ByVal value As String)
            _MachineName = value
        End Set
    End Property

    Private _SignalId As Integer = 0
    Public Property SignalId As Integer
        Get
            Return _SignalId
        End Get
        Private Set(ByVal value As Integer)
            _SignalId = value
        End Set
    End Property

    Private _StatusDescription As String = ""
    Public Property StatusDescription As String
        Get
            Return _StatusDescription
        End Get
        Private Set(ByVal value As String)
            _StatusDescription = value
        End Set
    End Property

    Private _StatusId As EAutoProcessSignalStatusId = EAutoProcessSignalStatusId.Created
    Public Property StatusId As EAutoProcessSignalStatusId
        Get
            Return _StatusId
        End Get
        Private Set(ByVal value As EAutoProcessSignalStatusId)
            _StatusId = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at construction time and is replaced by the file's UpdateTimestamp when that element
    ''' is present.
    ''' </summary>
    Private _UpdateTimestamp As DateTime = Now
    Public Property UpdateTimestamp As DateTime
        Get
            Return _UpdateTimestamp
        End Get
        Private Set(ByVal value As DateTime)
            _UpdateTimestamp = value
        End Set
    End Property

    Private _filename As String = ""
    Public Property Filename As String
        Get
            Return _filename
        End Get
        Private Set(ByVal value As String)
            _filename = value
        End Set
    End Property

    ''' <summary>
    ''' The prefix lives only in memory on this instance and carries over between Update calls. It
    ''' is never written or read as an element of its own.
    ''' </summary>
    Private Property HasPrefix As Boolean = False
    Private Property Prefix As String = ""
    Public Sub Update(ByVal statusId As EAutoProcessSignalStatusId, _
                      ByVal statusDescription As String, _
                      ByVal typeId As EUpdateMode, _
                      ByVal prefixId As EPrefixTypeId)
        ' One timestamp serves the elapsed check, the written UpdateTimestamp element and the
        ' property, so all three agree.
        Dim dtmNow = Now
        Dim blnDoSave As Boolean
        If typeId = EUpdateMode.Always2 Then
            blnDoSave = True
        Else
            ' Elapsed time is measured against Parameters.SignalFile's UpdateTimestamp. E.g. a
            ' last write at 10:00:00.4 and now 10:00:01.2 gives 0.8 s, so nothing is written, but
            ' the new status and description are kept for the next save.
            Dim oDtmElapsed = dtmNow.Subtract(Parameters.SignalFile.UpdateTimestamp)
            blnDoSave = (oDtmElapsed.TotalSeconds >= 1)
        End If

        Me.StatusId = statusId
        ' Trace: Update(..., "Step A", ..., Update) writes "Step A" and remembers it. A following
        ' Update(..., "Query 3", ..., Use) writes "Step A: Query 3". A Clear call then writes only
        ' its own text, and later Use calls get no prefix until another Update call.
        Select Case prefixId
            Case EPrefixTypeId.Clear, EPrefixTypeId.Update
                Me.HasPrefix = False
        End Select
        If Me.HasPrefix Then
            Me.StatusDescription = Prefix & ": " & statusDescription
        Else
            Me.StatusDescription = statusDescription
        End If

        Select Case prefixId
            Case EPrefixTypeId.Update
                Me.Prefix = statusDescription
                Me.HasPrefix = True
        End Select

        ' This instance's UpdateTimestamp advances only after a successful write.
        If blnDoSave Then
            If Me.ToXML(dtmNow) Then
                Me.UpdateTimestamp = dtmNow
            End If
        End If
    End Sub


    ''' <summary>
    ''' Builds the whole document anew and overwrites the file. Timestamps are written with
    ''' DateTime.ToString and read back with DateTime.TryParse, both in the current culture.
    ''' </summary>
    Private Function ToXML(ByVal updateTimestamp As DateTime) As Boolean
        Dim out = New XDocument
        Dim root = New XElement(m_strcRootElement)

        For Each eId As ESignalDataFieldId In [Enum].GetValues(GetType(ESignalDataFieldId))
            Dim strValue As String = ""
            Select Case eId
                Case ESignalDataFieldId.HasMachine
                    ' HasMachine is stored as "1" or "0", which FromXMLParse reads back through
                    ' its "1" fallback.
                    strValue = IIf(HasMachine, 1, 0).ToString
                Case ESignalDataFieldId.InvocationTimestamp
                    strValue = Me.InvocationTimestamp.ToString
                Case ESignalDataFieldId.MachineId
                    strValue = Me.MachineId.ToString
                Case ESignalDataFieldId.MachineName
                    strValue = Me.MachineName.Trim
                Case ESignalDataFieldId.SignalId
                    strValue = Me.SignalId.ToString("D")
                Case ESignalDataFieldId.StatusDescription
                    strValue = Me.StatusDescription
                Case ESignalDataFieldId.StatusId
                    ' "D" writes the numeric value rather than the name, e.g. "-1" for Completed.
                    strValue = Me.StatusId.ToString("D")
                Case ESignalDataFieldId.UpdateTimestamp
                    strValue = updateTimestamp.ToString
            End Select

            root.Add(New XElement(eId.ToString, strValue))
        Next
        out.Add(root)
        Try
            ' Any save failure, such as an unwritable path, returns False, so Update leaves
            ' UpdateTimestamp unchanged.
            out.Save(Me.Filename)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region
End Class
