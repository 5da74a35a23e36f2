''' <summary>
''' Holds process-wide state: a lazily cached, type-checked reference to the running WPF
''' application, and one SharedData instance created when the module is first used.
''' </summary>
Friend Module GlobalData
    Private m_MyRoot As Application = Nothing
    Private m_MyData As New SharedData

    Public ReadOnly Property MyRoot As Application
        Get
            If (m_MyRoot Is Nothing) Then
                m_MyRoot = TryCast(System.Windows.Application.Current, Application)
            End If
            Return m_MyRoot
        End Get
    End Property

    Public ReadOnly Property MyData As SharedData
        Get
            Return m_MyData
        End Get
    End Property
End Module
