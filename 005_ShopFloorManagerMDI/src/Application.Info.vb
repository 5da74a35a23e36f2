Partial Public Class Application
    Private _info As ApplicationServices.AssemblyInfo = Nothing

    ''' <summary>
    ''' The program's assembly attributes (title, product name, version, folder), as My.Application.Info
    ''' gives them in a Windows Forms program.
    ''' </summary>
    Friend ReadOnly Property Info As ApplicationServices.AssemblyInfo
        Get
            If _info Is Nothing Then
                _info = New ApplicationServices.AssemblyInfo(GetType(Application).Assembly)
            End If
            Return _info
        End Get
    End Property
End Class
