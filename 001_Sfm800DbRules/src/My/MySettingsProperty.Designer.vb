#If _MyType <> "Empty" Then

Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGenerated(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
        Friend ReadOnly Property Settings() As Global.Sfm800DbRules.My.MySettings
            Get
                Return Global.Sfm800DbRules.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace

#End If
