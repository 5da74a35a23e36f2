Namespace Crystal
''' <summary>
''' Declares a public class in the Crystal namespace with no members.
''' </summary>
Public Class CrystalAdapter

End Class
End Namespace
