Option Strict On
Option Explicit On


Namespace My.Resources
    
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '<summary>
        '  Returns the cached ResourceManager instance used by this class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ShopFloorManagerMDI.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '<summary>
        '  Overrides the current thread's CurrentUICulture property for all
        '  resource lookups using this strongly typed resource class.
        '</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
        
        Friend ReadOnly Property AboutBoxTitle() As String
            Get
                Return ResourceManager.GetString("AboutBoxTitle", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ConfirmOkToClosePrompt() As String
            Get
                Return ResourceManager.GetString("ConfirmOkToClosePrompt", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ConfirmOkToCloseTitle() As String
            Get
                Return ResourceManager.GetString("ConfirmOkToCloseTitle", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataTypeIdNameFloatValue() As String
            Get
                Return ResourceManager.GetString("DataTypeIdNameFloatValue", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataTypeIdNameIntegerValue() As String
            Get
                Return ResourceManager.GetString("DataTypeIdNameIntegerValue", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataTypeIdNameTextValue() As String
            Get
                Return ResourceManager.GetString("DataTypeIdNameTextValue", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property DataTypeIdNameUnknownValue() As String
            Get
                Return ResourceManager.GetString("DataTypeIdNameUnknownValue", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property FunctionNotImplementedYet() As String
            Get
                Return ResourceManager.GetString("FunctionNotImplementedYet", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property LoggedInUserFormat() As String
            Get
                Return ResourceManager.GetString("LoggedInUserFormat", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property MachineNameUserNameFormat() As String
            Get
                Return ResourceManager.GetString("MachineNameUserNameFormat", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property ManualDataInputWindow() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("ManualDataInputWindow", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        Friend ReadOnly Property MissingObjectLabel() As String
            Get
                Return ResourceManager.GetString("MissingObjectLabel", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NoDefinedMachines() As String
            Get
                Return ResourceManager.GetString("NoDefinedMachines", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NotLoggedIn() As String
            Get
                Return ResourceManager.GetString("NotLoggedIn", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NotReadyToRunConfigurationFileInvalidVersion() As String
            Get
                Return ResourceManager.GetString("NotReadyToRunConfigurationFileInvalidVersion", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NotReadyToRunInvalidConfigurationFile() As String
            Get
                Return ResourceManager.GetString("NotReadyToRunInvalidConfigurationFile", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property NotReadyToRunMissingConfigurationFile() As String
            Get
                Return ResourceManager.GetString("NotReadyToRunMissingConfigurationFile", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SelectADataItem() As String
            Get
                Return ResourceManager.GetString("SelectADataItem", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SelectAMachine() As String
            Get
                Return ResourceManager.GetString("SelectAMachine", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SelectIdentifierButtonCaptionNcFile() As String
            Get
                Return ResourceManager.GetString("SelectIdentifierButtonCaptionNcFile", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SelectIdentifierButtonCaptionUser() As String
            Get
                Return ResourceManager.GetString("SelectIdentifierButtonCaptionUser", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SelectIdentifierButtonTooltipNcFile() As String
            Get
                Return ResourceManager.GetString("SelectIdentifierButtonTooltipNcFile", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property SelectIdentifierButtonTooltipUser() As String
            Get
                Return ResourceManager.GetString("SelectIdentifierButtonTooltipUser", resourceCulture)
            End Get
        End Property
        
        Friend ReadOnly Property Version() As String
            Get
                Return ResourceManager.GetString("Version", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
