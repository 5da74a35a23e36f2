''' <summary>
''' Machine record built only through Create. It holds the id, the trimmed name, the remote request
''' flag and the cost and markup figures, and it supplies Id, Name and IsRemoteRequestCommandEnabled
''' to MachineToolBase. MarkupMultiplier turns the markup percentage into a factor. GetLoggedInUser
''' scans a folder named after the machine id under the configured login base for a file whose name
''' before the first dot is the id of a user in MyData.SfUsers.ById. The result is cached for 30
''' seconds, and NameAndLogin shows it.
''' </summary>
Public Class MachineTool
    Inherits MachineToolBase

    Private m_machineId As Integer = 0
    Private Property MachineId As Integer
        Get
            Return m_machineId
        End Get
        Set(ByVal value As Integer)
            m_machineId = value
        End Set
    End Property

    Private m_machineName As String = ""
    Private Property MachineName As String
        Get
            Return m_machineName
        End Get
        Set(ByVal value As String)
            ' A Nothing name throws here, so Create needs a name that is not Nothing.
            m_machineName = value.Trim
        End Set
    End Property

    Private Sub New()
        'default constructor disabled
    End Sub

    Private Sub New(ByVal intId As Integer, ByVal strName As String, ByVal blnIsRemoteRequestCommandEnabled As Boolean, ByVal machineCost As Decimal, ByVal laborCost As Decimal, ByVal overhead As Decimal, ByVal markupPercent As Integer, ByVal rrcMdiWarnsonManualProductionEvent As Boolean)
        Me.MachineId = intId
        Me.MachineName = strName
        Me.MachineIsRemoteRequestCommandEnabled = blnIsRemoteRequestCommandEnabled
        Me.MachineCost = machineCost
        Me.LaborCost = laborCost
        Me.Overhead = overhead
        Me.MarkupPercent = markupPercent
        Me.RRCMdiWarnsonManualProductionEvent = rrcMdiWarnsonManualProductionEvent
    End Sub

    Public Shared Function Create(ByVal intId As Integer, ByVal strName As String, ByVal blnIsRemoteRequestCommandEnabled As Boolean, ByVal machineCost As Decimal, ByVal laborCost As Decimal, ByVal overhead As Decimal, ByVal markupPercent As Integer, ByVal rrcMdiWarnsonManualProductionEvent As Boolean) As MachineTool
        Return New MachineTool(intId, strName, blnIsRemoteRequestCommandEnabled, machineCost, laborCost, overhead, markupPercent, rrcMdiWarnsonManualProductionEvent)
    End Function

    Private m_machineIsRemoteRequestCommandEnabled As Boolean = False
    Private Property MachineIsRemoteRequestCommandEnabled As Boolean
        Get
            Return m_machineIsRemoteRequestCommandEnabled
        End Get
        Set(ByVal value As Boolean)
            m_machineIsRemoteRequestCommandEnabled = value
        End Set
    End Property

    Private _machineCost As Decimal = 0
    Public Property MachineCost As Decimal
        Get
            Return _machineCost
        End Get
        Private Set(ByVal value As Decimal)
            _machineCost = value
        End Set
    End Property

    Private _laborCost As Decimal = 0
    Public Property LaborCost As Decimal
        Get
            Return _laborCost
        End Get
        Private Set(ByVal value As Decimal)
            _laborCost = value
        End Set
    End Property

    Private _overhead As Decimal = 0
    Public Property Overhead As Decimal
        Get
            Return _overhead
        End Get
        Private Set(ByVal value As Decimal)
            _overhead = value
        End Set
    End Property

    Private _markupPercent As Integer = 0
    Public Property MarkupPercent As Integer
        Get
            Return _markupPercent
        End Get
        Private Set(ByVal value As Integer)
            _markupPercent = value
        End Set
    End Property

    Private _rrcMdiWarnsonManualProductionEvent As Boolean = False
    Public Property RRCMdiWarnsonManualProductionEvent As Boolean
        Get
            Return _rrcMdiWarnsonManualProductionEvent
        End Get
        Private Set(ByVal value As Boolean)
            _rrcMdiWarnsonManualProductionEvent = value
        End Set
    End Property

    Public ReadOnly Property MarkupMultiplier As Decimal
        Get
            ' E.g. 15 gives 1 + 15/100 = 1.15, while zero or a negative percentage gives 1.
            Dim decMarkup As Decimal = CDec(MarkupPercent)
            Dim decResult As Decimal = 1
            If decMarkup > 0 Then
                decResult = decResult + decMarkup / 100
            End If
            Return decResult
        End Get
    End Property

    Public Overrides ReadOnly Property Id As Integer
        Get
            Return MachineId
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return MachineName
        End Get
    End Property

    Public ReadOnly Property NameAndLogin As String
        Get
            ' Reading this property can start a folder scan once the 30-second cache has expired.
            Dim oUser = Me.GetLoggedInUser
            If oUser Is Nothing Then
                Return Name & " (*not logged in*)"
            Else
                Return Name & " (" & oUser.UserName & ")"
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property IsRemoteRequestCommandEnabled As Boolean
        Get
            Return MachineIsRemoteRequestCommandEnabled
        End Get
    End Property

    ''' <summary>
    ''' Nothing here is DateTime.MinValue, so the first call always scans.
    ''' </summary>
    Private GetLoggedInUserLastUpdate As DateTime = Nothing
    Private LoggedInUser As SfUser = Nothing
    Public Function GetLoggedInUser() As SfUser
        Dim oNow As DateTime = Now
        ' Within 30 seconds of the last scan the cached user is returned, even when it is Nothing.
        If Me.GetLoggedInUserLastUpdateTimeout < oNow Then
            ' Stamped before scanning, so a scan that finds nothing, or a missing folder, is also
            ' cached for 30 seconds.
            Me.GetLoggedInUserLastUpdate = oNow
            Dim oResult As SfUser = Nothing
            Dim strFolderName = Me.UserLoginFolderName()
            If strFolderName.Length > 0 Then
                With My.Computer.FileSystem
                    If .DirectoryExists(strFolderName) Then
                        ' The first file, in the order GetFiles returns, whose id belongs to a
                        ' known user wins and ends the scan.
                        For Each strFilename In .GetFiles(strFolderName)
                            Dim fi = .GetFileInfo(strFilename)
                            ' InStr is 1-based: for "42.txt" it returns 3 and Left keeps "42". A
                            ' name without a dot is skipped, and a name starting with a dot leaves
                            ' an empty id that IsNumeric rejects.
                            Dim intPos = InStr(fi.Name, ".")
                            If intPos > 0 Then
                                Dim strIdPart = Left(fi.Name, intPos - 1)
                                If IsNumeric(strIdPart) Then
                                    Dim intId As Integer = 0
                                    ' TryParse still guards here, since IsNumeric also accepts
                                    ' text that is not an Integer, such as a number beyond the
                                    ' Integer range.
                                    If Integer.TryParse(strIdPart, intId) Then
                                        With MyData.SfUsers.ById
                                            If .ContainsKey(intId) Then
                                                oResult = .Item(intId)
                                                Exit For
                                            End If
                                        End With
                                    End If
                                End If
                            End If
                        Next
                    End If
                End With
            End If
            ' Stored even when Nothing, so a user whose file has gone is dropped at the next scan.
            Me.LoggedInUser = oResult
        End If
        Return Me.LoggedInUser
    End Function

    Private Function GetLoggedInUserLastUpdateTimeout() As DateTime
        Return DateAdd("s", 30, Me.GetLoggedInUserLastUpdate)
    End Function
    Private Function UserLoginFolderName() As String
        ' An empty base path gives an empty folder name, so no scan runs and the user stays
        ' Nothing. Otherwise the folder is the base path combined with the machine id, e.g.
        ' base\7.
        Dim strBasepath As String = Sfm800DbStructure.Common.DbConfig.UserLoginFolderBase()
        If Len(strBasepath) > 0 Then
            Return My.Computer.FileSystem.CombinePath(strBasepath, Me.MachineId.ToString)
        End If
        Return ""
    End Function

End Class
