' Lists the session roles in display order Open, Mark, Close, whatever their numeric order in the
' enum. Each pass over the enum values adds only the one role it selects, so each role appears
' exactly once.
Namespace MachineEvent
  Public Class SessionValueRoles
    Inherits List(Of SessionValue.RoleEnum)

    Public Sub New()
      Dim Values As [Array] = [Enum].GetValues(GetType(SessionValue.RoleEnum))

      For Each value As SessionValue.RoleEnum In Values
        Select Case value
          Case SessionValue.RoleEnum.Open
            Me.Add(value)
        End Select
      Next

      For Each value As SessionValue.RoleEnum In Values
        Select Case value
          Case SessionValue.RoleEnum.Mark
            Me.Add(value)
        End Select
      Next

      For Each value As SessionValue.RoleEnum In Values
        Select Case value
          Case SessionValue.RoleEnum.Close
            Me.Add(value)
        End Select
      Next

    End Sub

  End Class
End Namespace
