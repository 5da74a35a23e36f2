''' <summary>
''' Holds one remote request command for a connection: its id, text, enabled flag and shared
''' RemoteRequestCommandCommon. Create reads a row by matching column captions to ColumnEnum names
''' ignoring case, and skips DBNull values. It returns Nothing unless the connection id is nonzero,
''' the command id is defined (numbering starts at 1, so 0 fails) and the trimmed text is non-empty.
''' CreateDefault uses DefaultText, where GetOnce gives "GET", and sets the command enabled only
''' when SfmConfiguration reports the command; otherwise the text is empty and the command disabled.
''' UpdateCustomizableProperties later overwrites only CommandText, untrimmed, and IsEnabled.
''' </summary>
Public Class RemoteRequestCommand
    Public Enum ColumnEnum
        ConnectionId
        CommandId
        CommandText
        IsEnabled
    End Enum
    Public Enum CommandIdEnum
        SaveAsDncFile = 1
        GetOnce
        GetLoop
        StartNextQueueRequest
        QueueToSave
        OperatorIdentification
        AbortActiveGetLoopOrReceiveRequest
        Help
        HelpTopics
        ListFiles
        ListTemplate
        SendSelected
        CommandTemplate
        CncEmail
        CncEmailTemplate
        Replace
        GetDripFeed
        MachineEvent 'EVT
        ClearQueue
        GetLastResponse
        GetAll
        CommandSource
    End Enum
    Private Sub New()
        MyBase.New()
    End Sub
    Private Sub New(rrcc As RemoteRequestCommandCommon,
                    connectionId As Integer,
                    commandId As RemoteRequestCommand.CommandIdEnum,
                    strCommandText As String,
                    isEnabled As Boolean)
        MyBase.New()
        Me.Common = rrcc
        Me.ConnectionId = connectionId
        Me.CommandId = commandId
        Me.CommandText = strCommandText
        Me.IsEnabled = isEnabled
    End Sub
    Public Shared Function Create(dr As DataRow, dcc As DataColumnCollection, rrcc As RemoteRequestCommandCommon) As RemoteRequestCommand
        If dr Is Nothing Then Return Nothing
        If dcc Is Nothing Then Return Nothing
        If rrcc Is Nothing Then Return Nothing

        Dim thisConnectionId As Integer = 0
        Dim thisCommandId As RemoteRequestCommand.CommandIdEnum = CType(0, RemoteRequestCommand.CommandIdEnum)
        Dim thisCommandText As String = ""
        Dim thisIsEnabled As Boolean = False

        For Each dc As DataColumn In dcc  ' Get the data from each column
            Dim columnData As Object = dr(dc)

            If Not IsDBNull(columnData) Then
                For Each cEnum As ColumnEnum In [Enum].GetValues(GetType(ColumnEnum))
                    If cEnum.ToString.Equals(dc.Caption, StringComparison.InvariantCultureIgnoreCase) Then
                        Select Case cEnum
                            Case ColumnEnum.ConnectionId
                                If IsNumeric(columnData) Then thisConnectionId = CInt(columnData)
                            Case ColumnEnum.CommandId
                                If IsNumeric(columnData) Then thisCommandId = CType(CInt(columnData), RemoteRequestCommand.CommandIdEnum)
                            Case ColumnEnum.CommandText
                                thisCommandText = columnData.ToString.Trim
                            Case ColumnEnum.IsEnabled
                                thisIsEnabled = CBool(columnData)
                        End Select
                    End If
                Next
            End If
        Next
        If thisConnectionId = 0 Then Return Nothing
        If Not [Enum].IsDefined(GetType(RemoteRequestCommand.CommandIdEnum), thisCommandId) Then Return Nothing
        If thisCommandText.Length = 0 Then Return Nothing

        Return New RemoteRequestCommand(rrcc, thisConnectionId, thisCommandId, thisCommandText, thisIsEnabled)
    End Function
    Public Shared Function CreateDefault(ec As RemoteRequestCommand.CommandIdEnum, rrcc As RemoteRequestCommandCommon, connectionId As Integer) As RemoteRequestCommand
        Dim defaultText As String = ""
        Dim isConFigured As Boolean = False
        If GlobalData.MyData.SfmConfiguration(ec) Then
            defaultText = RemoteRequestCommand.DefaultText(ec)
            isConFigured = True
        End If
        Return New RemoteRequestCommand(rrcc, connectionId, ec, defaultText, isConFigured)
    End Function
    Public Function DefaultText() As String
        Return DefaultText(Me.CommandId)
    End Function
    Public Shared Function DefaultText(commandId As RemoteRequestCommand.CommandIdEnum) As String
        Select Case commandId
            Case CommandIdEnum.AbortActiveGetLoopOrReceiveRequest
                Return "ABORT"
            Case CommandIdEnum.ClearQueue
                Return "CLR"
            Case CommandIdEnum.CncEmail
                Return "CNCEMAIL"
            Case CommandIdEnum.CncEmailTemplate
                Return "CNCEMAILTEMPLATE"
            Case CommandIdEnum.CommandTemplate
                Return "COMMANDTEMPLATE"
            Case CommandIdEnum.GetDripFeed
                Return "GETDRIPFEED"
            Case CommandIdEnum.GetLoop
                Return "GETLOOP"
            Case CommandIdEnum.GetOnce
                Return "GET"
            Case CommandIdEnum.Help
                Return "HELP"
            Case CommandIdEnum.HelpTopics
                Return "HELPTOPICS"
            Case CommandIdEnum.ListFiles
                Return "LIST"
            Case CommandIdEnum.ListTemplate
                Return "LISTTEMPLATE"
            Case CommandIdEnum.MachineEvent
                Return "EVT"
            Case CommandIdEnum.OperatorIdentification
                Return "OPER="
            Case CommandIdEnum.QueueToSave
                Return "QUEUETOSAVE"
            Case CommandIdEnum.Replace
                Return "REPLACE"
            Case CommandIdEnum.SaveAsDncFile
                Return "SAVE"
            Case CommandIdEnum.SendSelected
                Return "SENDSELECTED"
            Case CommandIdEnum.StartNextQueueRequest
                Return "STARTNEXT"
            Case Else
                Return ""
        End Select
    End Function
    Public Sub UpdateCustomizableProperties(dr As DataRow, dcc As DataColumnCollection)
        If dr Is Nothing Then Exit Sub
        If dcc Is Nothing Then Exit Sub

        For Each dc As DataColumn In dcc  ' Get the data from each column
            For Each cEnum As ColumnEnum In [Enum].GetValues(GetType(ColumnEnum))
                Select Case cEnum
                    Case ColumnEnum.CommandText, ColumnEnum.IsEnabled
                        If cEnum.ToString.Equals(dc.Caption, StringComparison.InvariantCultureIgnoreCase) Then
                            Dim columnData As Object = dr(dc)
                            If Not IsDBNull(columnData) Then
                                Select Case cEnum
                                    Case ColumnEnum.CommandText
                                        Me.CommandText = columnData.ToString
                                    Case ColumnEnum.IsEnabled
                                        Me.IsEnabled = CBool(columnData)
                                End Select
                            End If
                        End If
                End Select
            Next
        Next
    End Sub
    Private _common As RemoteRequestCommandCommon = Nothing
    Public Property Common As RemoteRequestCommandCommon
        Get
            Return _common
        End Get
        Private Set(value As RemoteRequestCommandCommon)
            _common = value
        End Set
    End Property
    Private _connectionId As Integer = 0
    Public Property ConnectionId As Integer
        Get
            Return _connectionId
        End Get
        Private Set(value As Integer)
            _connectionId = value
        End Set
    End Property
    Private _commandId As RemoteRequestCommand.CommandIdEnum = CType(0, RemoteRequestCommand.CommandIdEnum)
    Public Property CommandId As RemoteRequestCommand.CommandIdEnum
        Get
            Return _commandId
        End Get
        Private Set(value As RemoteRequestCommand.CommandIdEnum)
            _commandId = value
        End Set
    End Property
    Private _commandText As String = ""
    Public Property CommandText As String
        Get
            Return _commandText
        End Get
        Private Set(value As String)
            _commandText = value
        End Set
    End Property
    Private _isEnabled As Boolean = False
    Public Property IsEnabled As Boolean
        Get
            Return _isEnabled
        End Get
        Private Set(value As Boolean)
            _isEnabled = value
        End Set
    End Property
End Class
