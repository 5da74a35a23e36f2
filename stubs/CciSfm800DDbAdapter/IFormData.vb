' Stand-in for the outside COM rules adapter (CciSfm800DDbAdapter), which can't be had here:
' how the adapter sees a client window (the owner of its dialogs).

Public Interface IFormData
    ReadOnly Property Caption As String
    ReadOnly Property IsValid As Boolean
    ReadOnly Property MDIChild As Boolean
    ReadOnly Property MousePointer As EPointerConstants
    ReadOnly Property Name As String
    ReadOnly Property Root As IFormData
    ReadOnly Property Tag As String
    ReadOnly Property WindowState As EWindowState
    ReadOnly Property HeightInPixels As Double
    ReadOnly Property LeftInPixels As Double
    ReadOnly Property TopInPixels As Double
    ReadOnly Property WidthInPixels As Double
    ReadOnly Property GetEnabled As Boolean
    Function TextWidthInPixels(ByVal s As String) As Double
End Interface
