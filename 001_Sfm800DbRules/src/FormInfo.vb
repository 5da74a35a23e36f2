Imports CciSfm800DDbAdapter

''' <summary>
''' Exposes a client form to the adapter. Create returns Nothing for a Nothing client, so Client is
''' set on every instance and IsValid then depends on Client.IsValid alone.
''' </summary>
Public Class FormInfo
    Implements CciSfm800DDbAdapter.IFormData


#Region " Constructor Create "
    ''' <summary>
    ''' Both constructors are private, so outside code can only get an instance through Create.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Client is set only here, so each instance stays bound to the one client it was created with.
    ''' </summary>
    Private Sub New(ByVal oClient As FormInfoClientInterface)
        Client = oClient
    End Sub

    ''' <summary>
    ''' Callers must test the result for Nothing, because a Nothing client gives no wrapper at all
    ''' rather than a wrapper whose IsValid is False.
    ''' </summary>
    Public Shared Function Create(ByVal oClient As FormInfoClientInterface) As FormInfo
        If oClient Is Nothing Then
            Return Nothing
        Else
            Return New FormInfo(oClient)
        End If
    End Function
#End Region

#Region " Client "
    Private _client As FormInfoClientInterface
    ''' <summary>
    ''' The property is private, so the adapter reaches the client only through the IFormData
    ''' members below.
    ''' </summary>
    Private Property Client() As FormInfoClientInterface
        Get
            Return _client
        End Get
        Set(ByVal AssignedValue As FormInfoClientInterface)
            _client = AssignedValue
        End Set
    End Property
#End Region

#Region " IFormData "
    '   Implements IFormData from Adapter
    Public ReadOnly Property Caption() As String Implements CciSfm800DDbAdapter.IFormData.Caption
        Get
            ' For an invalid form, Caption, the pixel sizes, GetEnabled and TextWidthInPixels
            ' return "", 0 or False instead of asking the client.
            If IsValid Then
                Return Client.Caption
            Else
                Return ""
            End If

        End Get
    End Property

    Public ReadOnly Property IsValid() As Boolean Implements CciSfm800DDbAdapter.IFormData.IsValid
        Get
            ' AndAlso short-circuits, so Client.IsValid is never called when Client is Nothing.
            ' Each guarded member calls this first, so one guarded read asks the client twice:
            ' once for validity and once for the value.
            Return Not (Client Is Nothing) AndAlso Client.IsValid
        End Get
    End Property

    ''' <summary>
    ''' MDIChild, MousePointer, Name, Root, Tag and WindowState read the client whatever IsValid
    ''' says.
    ''' </summary>
    Public ReadOnly Property MDIChild() As Boolean Implements CciSfm800DDbAdapter.IFormData.MDIChild
        Get
            ' The client's value is passed through unchanged and is not checked against IsValid.
            Return Client.MdiChild
        End Get
    End Property

    Public ReadOnly Property MousePointer() As CciSfm800DDbAdapter.EPointerConstants Implements CciSfm800DDbAdapter.IFormData.MousePointer
        Get
            ' The client value goes through ToMousePointer instead of a direct cast, so the two
            ' enums do not need to share numeric values.
            Return ToMousePointer(Client.MousePointer)
        End Get
    End Property

    ''' <summary>
    ''' Client pointers with no adapter counterpart become vbDefault.
    ''' </summary>
    Private Function ToMousePointer(ByVal enmFrom As FormInfoClientInterface.MousePointerConstants) As EPointerConstants
        ' Each case matches a client constant to the adapter constant of the same name; for
        ' example, client vbSizeNortheast becomes adapter vbSizeNortheast. A pointer constant
        ' added to the client enum needs its own Case here, or it silently lands in Case Else.
        Select Case enmFrom
            Case FormInfoClientInterface.MousePointerConstants.vbArrow
                Return EPointerConstants.vbArrow
            Case FormInfoClientInterface.MousePointerConstants.vbArrowHourGlass
                Return EPointerConstants.vbArrowHourGlass
            Case FormInfoClientInterface.MousePointerConstants.vbArrowQuestion
                Return EPointerConstants.vbArrowQuestion
            Case FormInfoClientInterface.MousePointerConstants.vbCrosshair
                Return EPointerConstants.vbCrosshair
            Case FormInfoClientInterface.MousePointerConstants.vbDefault
                Return EPointerConstants.vbDefault
            Case FormInfoClientInterface.MousePointerConstants.vbHourGlass
                Return EPointerConstants.vbHourGlass
            Case FormInfoClientInterface.MousePointerConstants.vbIbeam
                Return EPointerConstants.vbIbeam
            Case FormInfoClientInterface.MousePointerConstants.vbNoDrop
                Return EPointerConstants.vbNoDrop
            Case FormInfoClientInterface.MousePointerConstants.vbSizeAll
                Return EPointerConstants.vbSizeAll
            Case FormInfoClientInterface.MousePointerConstants.vbSizeNortheast
                Return EPointerConstants.vbSizeNortheast
            Case FormInfoClientInterface.MousePointerConstants.vbSizeNorth
                Return EPointerConstants.vbSizeNorth
            Case FormInfoClientInterface.MousePointerConstants.vbSizeNorthwest
                Return EPointerConstants.vbSizeNorthwest
            Case FormInfoClientInterface.MousePointerConstants.vbSizeWest
                Return EPointerConstants.vbSizeWest
            Case FormInfoClientInterface.MousePointerConstants.vbSizeSE
                Return EPointerConstants.vbSizeSE
            Case FormInfoClientInterface.MousePointerConstants.vbSizeSW
                Return EPointerConstants.vbSizeSW
            Case FormInfoClientInterface.MousePointerConstants.vbSizeS
                Return EPointerConstants.vbSizeS
            Case FormInfoClientInterface.MousePointerConstants.vbSizeE
                Return EPointerConstants.vbSizeE
            Case FormInfoClientInterface.MousePointerConstants.vbUpArrow
                Return EPointerConstants.vbUpArrow
            Case Else
                Return EPointerConstants.vbDefault
        End Select
    End Function

    Public ReadOnly Property Name() As String Implements CciSfm800DDbAdapter.IFormData.Name
        Get
            ' The name is returned exactly as the client gives it, with no guard and no
            ' conversion.
            Return Client.Name
        End Get
    End Property

    ''' <summary>
    ''' Each read wraps the client's root in a new FormInfo. A Nothing root gives Nothing.
    ''' </summary>
    Public ReadOnly Property Root() As CciSfm800DDbAdapter.IFormData Implements CciSfm800DDbAdapter.IFormData.Root
        Get
            ' Because each read yields a distinct instance, two Root results should not be
            ' compared by reference, even when they wrap the same client root.
            Return Create(Client.Root)
        End Get
    End Property

    Public ReadOnly Property Tag() As String Implements CciSfm800DDbAdapter.IFormData.Tag
        Get
            ' Tag is sent as text through ToString, whatever type the client holds.
            Return Client.Tag.ToString()
        End Get
    End Property

    Public ReadOnly Property WindowState() As CciSfm800DDbAdapter.EWindowState Implements CciSfm800DDbAdapter.IFormData.WindowState
        Get
            ' As with MousePointer, the state is translated by name rather than cast, so the
            ' adapter only ever receives one of its own three EWindowState values.
            Return ToWindowState(Client.WindowState)
        End Get
    End Property

    ''' <summary>
    ''' Any state other than maximized or minimized, including undefined values, becomes vbNormal.
    ''' </summary>
    Private Function ToWindowState(ByVal enmFrom As FormInfoClientInterface.WindowStateConstants) As EWindowState
        ' For example, client vbMinimized becomes adapter vbMinimized, and client vbNormal falls
        ' to Case Else, which gives the same vbNormal result.
        Select Case enmFrom
            Case FormInfoClientInterface.WindowStateConstants.vbMaximized
                Return EWindowState.vbMaximized
            Case FormInfoClientInterface.WindowStateConstants.vbMinimized
                Return EWindowState.vbMinimized
            Case Else
                Return EWindowState.vbNormal
        End Select
    End Function

#End Region

#Region " SfmFormControl "
    '   Implements SfmFormControl from Adapter
    Public ReadOnly Property HeightInPixels() As Double Implements CciSfm800DDbAdapter.IFormData.HeightInPixels
        Get
            ' An invalid form therefore reports a height of 0, the same as a valid zero-height
            ' form. A caller that must tell the two apart has to check IsValid itself.
            If IsValid Then
                Return Client.HeightInPixels
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property LeftInPixels() As Double Implements CciSfm800DDbAdapter.IFormData.LeftInPixels
        Get
            ' The same guard applies to position: an invalid form reads as being at left 0, which
            ' looks the same as a valid form at the left edge.
            If IsValid Then
                Return Client.LeftInPixels
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property TopInPixels() As Double Implements CciSfm800DDbAdapter.IFormData.TopInPixels
        Get
            ' An invalid form reads as top 0, so the pixel position alone cannot separate it from
            ' a valid form at the top edge.
            If IsValid Then
                Return Client.TopInPixels
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property WidthInPixels() As Double Implements CciSfm800DDbAdapter.IFormData.WidthInPixels
        Get
            ' The same guard applies to width, so for an invalid form HeightInPixels and
            ' WidthInPixels both read 0.
            If IsValid Then
                Return Client.WidthInPixels
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property GetEnabled() As Boolean Implements CciSfm800DDbAdapter.IFormData.GetEnabled
        Get
            ' An invalid form reads as disabled, so the adapter treats it the same way as a valid
            ' form the client reports as not enabled.
            If IsValid Then
                Return Client.Enabled
            Else
                Return False
            End If
        End Get
    End Property

    Public Function TextWidthInPixels(ByVal s As String) As Double Implements CciSfm800DDbAdapter.IFormData.TextWidthInPixels
        ' The string is passed to the client unchanged, and the measuring is done by the client.
        ' For an invalid form no measuring happens, so "abc" and an empty string both give 0.
        If IsValid Then
            Return Client.TextWidthInPixels(s)
        Else
            Return 0
        End If
    End Function
#End Region

End Class
