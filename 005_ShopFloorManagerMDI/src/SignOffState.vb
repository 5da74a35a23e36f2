''' <summary>
''' Holds the standard sign-off ids, where 0 is unapproved and 1 is approved.
''' </summary>
Public Class SignOffState
    Public Enum StandardIdEnum
        Unapproved = 0
        Approved = 1
    End Enum
End Class
