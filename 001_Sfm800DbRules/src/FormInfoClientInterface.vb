''' <summary>
''' Read-only view of a form's window that a client supplies: caption, name, tag, pixel position and
''' size, window state, mouse pointer, MDI-child flag and a root form of the same type. Enabled is
''' the only writable member, and TextWidthInPixels measures a string in pixels.
''' </summary>
Public Interface FormInfoClientInterface

  ''' <summary>
  ''' Each vb-prefixed name aliases a plain name's value, so several names share one number; for
  ''' example, vbSizeNortheast and vbSizeSW both equal SizeNESW, which is 11.
  ''' </summary>
  Enum MousePointerConstants
    [Default] = 0
    Arrow = 1
    ArrowHourglass = 2
    ArrowQuestion = 3
    Crosshair = 4
    Custom = 5
    Hourglass = 6
    Ibeam = 7
    IconPointer = 8
    NoDrop = 9
    SizeAll = 10
    SizeNESW = 11
    SizeNS = 12
    SizeNWSE = 13
    SizePointer = 14
    SizeWE = 15
    UpArrow = 16
    vbDefault = [Default]
    vbArrow = Arrow
    vbArrowHourglass = ArrowHourglass
    vbArrowQuestion = ArrowQuestion
    vbCrosshair = Crosshair
    vbCustom = Custom
    vbHourglass = Hourglass
    vbIbeam = Ibeam
    vbNoDrop = NoDrop
    vbSizeAll = SizeAll
    vbSizeNortheast = SizeNESW
    vbSizeSW = SizeNESW
    vbSizeNorth = SizeNS
    vbSizeS = SizeNS
    vbSizeNS = SizeNS
    vbSizeNorthwest = SizeNWSE
    vbSizeSE = SizeNWSE
    vbSizeWest = SizeWE
    vbSizeE = SizeWE
    vbSizeWE = SizeWE
    vbUpArrow = UpArrow
  End Enum

  ''' <summary>
  ''' Only three distinct values exist, 0 to 2; the vb-prefixed names are aliases of the same
  ''' numbers.
  ''' </summary>
  Enum WindowStateConstants
    Normal = 0
    Minimized = 1
    Maximized = 2
    vbNormal = Normal
    vbMinimized = Minimized
    vbMaximized = Maximized
  End Enum

  Property Enabled As Boolean
  Function TextWidthInPixels(ByVal s As String) As Double

  ReadOnly Property Caption As String
  ReadOnly Property HeightInPixels As Double
  ReadOnly Property IsValid As Boolean
  ReadOnly Property LeftInPixels As Double
  ReadOnly Property MdiChild As Boolean
  ReadOnly Property MousePointer As MousePointerConstants
  ReadOnly Property Name() As String
  ReadOnly Property Root As FormInfoClientInterface
  ReadOnly Property Tag As String
  ReadOnly Property TopInPixels As Double
  ReadOnly Property WidthInPixels As Double
  ReadOnly Property WindowState As WindowStateConstants

End Interface
