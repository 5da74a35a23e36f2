''' <summary>
''' Adapts a WPF window to the Sfm800DbRules form-information interface, so shared rule code can
''' read the window's caption, position, size, cursor, state and tag, switch its enabled flag and
''' measure text in its font. Instances come only from Create, which returns Nothing for a null
''' window, so callers must check the result. Each window-reading member first checks IsValid and
''' falls back to a neutral value ("" for text, 0 for numbers, False, vbDefault or vbNormal) when no
''' window is held. Values are read from the window on every call and never cached, so each read
''' reflects the window as it is at that moment.
''' </summary>
Public Class FormInfoClient
    Implements Sfm800DbRules.FormInfoClientInterface

    ''' <summary>
    ''' An object built by this constructor has no window, so it reports IsValid as False and each
    ''' member returns its fallback value.
    ''' </summary>
    Private Sub New()

    End Sub

    Private Sub New(ByVal oClientWindow As System.Windows.Window)
        Me.ClientWindow = oClientWindow
    End Sub
    ''' <summary>
    ''' A null window gives Nothing instead of an instance, so any object this returns starts out
    ''' holding a window.
    ''' </summary>
    Public Shared Function Create(ByVal oClientWindow As System.Windows.Window) As FormInfoClient
        If oClientWindow Is Nothing Then
            Return Nothing
        Else
            Return New FormInfoClient(oClientWindow)
        End If
    End Function

    ''' <summary>
    ''' This is set once by the constructor, and no other code here assigns it.
    ''' </summary>
    Private Property ClientWindow As System.Windows.Window

    ' Implement interface 
    Public ReadOnly Property Caption As String Implements Sfm800DbRules.FormInfoClientInterface.Caption
        Get
            If Me.IsValid Then
                Return Me.ClientWindow.Title
            End If
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' The WPF Height is returned as WPF reports it, with no unit conversion. LeftInPixels,
    ''' TopInPixels and WidthInPixels work the same way.
    ''' </summary>
    Public ReadOnly Property HeightInPixels As Double Implements Sfm800DbRules.FormInfoClientInterface.HeightInPixels
        Get
            If Me.IsValid Then
                Return Me.ClientWindow.Height
            End If
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' This is the guard for the window-reading members. It only checks that a window reference is
    ''' held, not whether the window is shown or already closed.
    ''' </summary>
    Public ReadOnly Property IsValid As Boolean Implements Sfm800DbRules.FormInfoClientInterface.IsValid
        Get
            Return (Not (Me.ClientWindow Is Nothing))
        End Get
    End Property
    Public ReadOnly Property LeftInPixels As Double Implements Sfm800DbRules.FormInfoClientInterface.LeftInPixels
        Get
            If Me.IsValid Then
                Return Me.ClientWindow.Left
            End If
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' This is a constant, so a wrapped WPF window is reported as never being an MDI child.
    ''' </summary>
    Public ReadOnly Property MdiChild As Boolean Implements Sfm800DbRules.FormInfoClientInterface.MdiChild
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' The window's cursor is turned into text, and that text is parsed as a CursorType name. A
    ''' null cursor, or text that names no CursorType member, ends at the vbDefault return at the
    ''' bottom.
    ''' </summary>
    Public ReadOnly Property MousePointer As Sfm800DbRules.FormInfoClientInterface.MousePointerConstants Implements Sfm800DbRules.FormInfoClientInterface.MousePointer
        Get
            If Me.IsValid Then
                Dim oData As Object
                Dim oData_enumType As System.Windows.Input.CursorType
                oData = Me.ClientWindow.Cursor
                If oData Is Nothing Then
                    Return Sfm800DbRules.FormInfoClientInterface.MousePointerConstants.vbDefault
                End If
                ' For example, a cursor whose string form is "Wait" parses to CursorType.Wait and
                ' comes back as vbHourglass.
                If [Enum].TryParse(Of System.Windows.Input.CursorType)(oData.ToString(), oData_enumType) Then
                    ' The mapping is many-to-one: ArrowCD and No both give vbNoDrop, and Hand,
                    ' None and Pen all give vbCustom. The exact cursor therefore cannot be
                    ' recovered from the result.
                    Select Case oData_enumType
                        Case System.Windows.Input.CursorType.AppStarting
                            Return Sfm800DbRules.FormInfoClientInterface.MousePointerConstants.vbArrowHourglass
                        Case System.Windows.Input.CursorType.ArrowCD
                            Return Sfm800DbRules.FormInfoClientInterface.MousePointerConstants.vbNoDrop
                        Case System.Windows.Input.CursorType.Cross
                            Return Sfm800DbRules.FormInfoClientInterface.MousePointerConstants.vbCrosshair
                        Case System.Windows.Input.CursorType.Hand
                            Return Sfm800DbRules.FormInfoClientInterface.MousePointerConstants.vbCustom
                        Case System.Windows.Input.CursorType.Help
                            Return Sfm800DbRules.FormInfoClientInterface.MousePointerConstants.vbArrowQuestion
                        Case System.Windows.Input.CursorType.No
                            Return Sfm800DbRules.FormInfoClientInterface.MousePointerConstants.vbNoDrop
                        Case System.Windows.Input.CursorType.None
                            Return Sfm800DbRules.FormInfoClientInterface.MousePointerConstants.vbCustom
                        Case System.Windows.Input.CursorType.Pen
                            Return Sfm800DbRules.FormInfoClientInterface.MousePointerConstants.vbCustom
                        Case System.Windows.Input.CursorType.ScrollNS
                            Return Sfm800DbRules.FormInfoClientInterface.MousePointerConstants.vbSizeNS
                        Case System.Windows.Input.CursorType.ScrollWE
                            Return Sfm800DbRules.FormInfoClientInterface.MousePointerConstants.vbSizeWE
                        Case System.Windows.Input.CursorType.SizeAll
                            Return Sfm800DbRules.FormInfoClientInterface.MousePointerConstants.vbSizeAll
                        Case System.Windows.Input.CursorType.UpArrow
                            Return Sfm800DbRules.FormInfoClientInterface.MousePointerConstants.vbUpArrow
                        Case System.Windows.Input.CursorType.Wait
                            Return Sfm800DbRules.FormInfoClientInterface.MousePointerConstants.vbHourglass
                        ' Arrow, IBeam, SizeNS, SizeWE, the diagonal size types and every other
                        ' type not listed above all come back as vbDefault.
                        Case Else ' DefaultDefault
                            Return Sfm800DbRules.FormInfoClientInterface.MousePointerConstants.vbDefault
                    End Select
                End If
            End If
            Return Sfm800DbRules.FormInfoClientInterface.MousePointerConstants.vbDefault
        End Get
    End Property
    Public ReadOnly Property Name As String Implements Sfm800DbRules.FormInfoClientInterface.Name
        Get
            If Me.IsValid Then
                Return Me.ClientWindow.Name
            End If
            Return ""
        End Get
    End Property
    Public ReadOnly Property Root As Sfm800DbRules.FormInfoClientInterface Implements Sfm800DbRules.FormInfoClientInterface.Root
        Get
            ' There is no parent for WPF Window
            '  In most cases, this will be the interface itself
            Return Me
        End Get
    End Property
    Public ReadOnly Property Tag As String Implements Sfm800DbRules.FormInfoClientInterface.Tag
        Get
            Dim strTag As String
            strTag = ""
            ' With no window or no Tag, the empty string set above is returned.
            If Me.IsValid Then
                If (Not (Me.ClientWindow.Tag Is Nothing)) Then
                    ' ToString on an arbitrary Tag object may throw. Any exception is swallowed,
                    ' and the empty string is returned instead.
                    Try
                        strTag = Me.ClientWindow.Tag.ToString
                    Catch ex As Exception

                    End Try
                End If
            End If
            Return strTag
        End Get
    End Property
    Public ReadOnly Property TopInPixels As Double Implements Sfm800DbRules.FormInfoClientInterface.TopInPixels
        Get
            If Me.IsValid Then
                Return Me.ClientWindow.Top
            End If
            Return 0
        End Get
    End Property
    Public ReadOnly Property WidthInPixels As Double Implements Sfm800DbRules.FormInfoClientInterface.WidthInPixels
        Get
            If Me.IsValid Then
                Return Me.ClientWindow.Width
            End If
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' WPF window states are mapped onto the interface's three constants. Normal, any state not
    ''' listed, and a missing window all give vbNormal.
    ''' </summary>
    Public ReadOnly Property WindowState As Sfm800DbRules.FormInfoClientInterface.WindowStateConstants Implements Sfm800DbRules.FormInfoClientInterface.WindowState
        Get
            If Me.IsValid Then
                Select Case Me.ClientWindow.WindowState
                    Case System.Windows.WindowState.Maximized
                        Return Sfm800DbRules.FormInfoClientInterface.WindowStateConstants.vbMaximized
                    Case System.Windows.WindowState.Minimized
                        Return Sfm800DbRules.FormInfoClientInterface.WindowStateConstants.vbMinimized
                    Case Else
                        Return Sfm800DbRules.FormInfoClientInterface.WindowStateConstants.vbNormal
                End Select
            End If
            Return Sfm800DbRules.FormInfoClientInterface.WindowStateConstants.vbNormal
        End Get
    End Property

    ''' <summary>
    ''' This reads and writes the window's IsEnabled. Without a window the getter reports False and
    ''' the setter does nothing.
    ''' </summary>
    Public Property Enabled As Boolean Implements Sfm800DbRules.FormInfoClientInterface.Enabled
        Get
            If Me.IsValid Then
                Return Me.ClientWindow.IsEnabled
            End If
            Return False
        End Get
        Set(Value As Boolean)
            If Me.IsValid Then
                Me.ClientWindow.IsEnabled = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Text is measured with GDI text rendering rather than WPF layout. A System.Drawing font is
    ''' built from the window's first family name, with its FontSize taken as a pixel size, and
    ''' TextRenderer returns the width as a whole number of pixels.
    ''' </summary>
    Public Function TextWidthInPixels(ByVal s As String) As Double Implements Sfm800DbRules.FormInfoClientInterface.TextWidthInPixels
        If Me.IsValid Then
            Dim oFamilyName As KeyValuePair(Of System.Windows.Markup.XmlLanguage, String)
            ' FamilyNames is keyed by language, and First takes whichever entry the collection
            ' enumerates first. It throws if the family has no names at all.
            oFamilyName = Me.ClientWindow.FontFamily.FamilyNames.First()
            ' Convert.ToSingle narrows the Double font size to a Single. The Using block disposes
            ' the GDI+ font after measuring, even if MeasureText throws.
            Using oWinFont As New System.Drawing.Font(oFamilyName.Value, Convert.ToSingle(Me.ClientWindow.FontSize), System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
                Dim oSize As System.Drawing.Size
                ' A null or empty s measures as a width of 0.
                oSize = System.Windows.Forms.TextRenderer.MeasureText(s, oWinFont)
                Return oSize.Width
            End Using
        Else
            Return 0
        End If
    End Function
End Class
