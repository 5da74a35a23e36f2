' Test stand-in, not part of the program: the few PresentationFramework types that the non-UI
' classes under test touch. Mono has no WPF, so Mono's assembly loader asks AssemblyResolve for
' PresentationFramework and gets this assembly instead; on Windows the real WPF is found first and
' these types are never used.
Namespace Global.System.Windows
    Public Enum MessageBoxResult
        None = 0
    End Enum

    Public Class MessageBox
        ''' <summary>
        ''' What the program would have shown, newest last.
        ''' </summary>
        Public Shared ReadOnly Shown As New Global.System.Collections.Generic.List(Of String)

        Public Shared Function Show(ByVal text As String) As MessageBoxResult
            Shown.Add(text)
            Return MessageBoxResult.None
        End Function
    End Class

    Public Class Window
    End Class

    Public Class StartupEventArgs
        Inherits EventArgs
    End Class
    Public Delegate Sub StartupEventHandler(ByVal sender As Object, ByVal e As StartupEventArgs)

    Public Class ExitEventArgs
        Inherits EventArgs
    End Class
    Public Delegate Sub ExitEventHandler(ByVal sender As Object, ByVal e As ExitEventArgs)

    ''' <summary>
    ''' As in WPF, the first Application made becomes Current.
    ''' </summary>
    Public Class Application
        Public Sub New()
            If Current Is Nothing Then Current = Me
        End Sub
        Public Shared Property Current As Application
        Public Event Startup As StartupEventHandler
        Public Event [Exit] As ExitEventHandler
    End Class
End Namespace

Namespace Global.ShopFloorManagerMDI.Tests
    ''' <summary>
    ''' Hooks the stand-in in and makes the program's Application object, once per test run.
    ''' </summary>
    Friend Module WpfStandIn
        Private _app As Object = Nothing
        Private ReadOnly _lock As New Object

        ''' <summary>
        ''' Test classes run in parallel, so only the first call hooks in and makes the Application.
        ''' </summary>
        Friend Sub Use()
            SyncLock _lock
                If _app Is Nothing Then Start()
            End SyncLock
        End Sub

        Private Sub Start()
            AddHandler AppDomain.CurrentDomain.AssemblyResolve,
                Function(sender As Object, e As ResolveEventArgs) As Reflection.Assembly
                    If e.Name.StartsWith("PresentationFramework,", StringComparison.Ordinal) Then
                        Return GetType(WpfStandIn).Assembly
                    End If
                    Return Nothing
                End Function
            _app = Activator.CreateInstance(GetType(AppConfiguration).Assembly.GetType("ShopFloorManagerMDI.Application"))
        End Sub

        ''' <summary>
        ''' Hands the program a settings file as its command line would, without the windows.
        ''' </summary>
        Friend Sub Configure(ByVal config As AppConfiguration)
            Use()
            _app.GetType().GetProperty("Configuration").SetValue(_app, config)
        End Sub
    End Module
End Namespace
