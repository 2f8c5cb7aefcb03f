Option Strict On
Option Explicit On



<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
 System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Friend Class ResCommand
    
    Private Shared resourceMan As Global.System.Resources.ResourceManager
    
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo
    
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>  _
    Friend Sub New()
        MyBase.New
    End Sub
    
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("RegFix.ResCommand", GetType(ResCommand).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property
    
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set
            resourceCulture = value
        End Set
    End Property
    
    Friend Shared ReadOnly Property cmdFixAccess() As String
        Get
            Return ResourceManager.GetString("cmdFixAccess", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ConstCommandIdentifier() As String
        Get
            Return ResourceManager.GetString("ConstCommandIdentifier", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MsgErrorWhileCommand() As String
        Get
            Return ResourceManager.GetString("MsgErrorWhileCommand", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MsgNoCommands() As String
        Get
            Return ResourceManager.GetString("MsgNoCommands", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MsgRegistryKeyFixed() As String
        Get
            Return ResourceManager.GetString("MsgRegistryKeyFixed", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MsgRegistryKeyNotFixed() As String
        Get
            Return ResourceManager.GetString("MsgRegistryKeyNotFixed", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MsgUnexpectedErrorOccurred() As String
        Get
            Return ResourceManager.GetString("MsgUnexpectedErrorOccurred", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MsgWrongCommand() As String
        Get
            Return ResourceManager.GetString("MsgWrongCommand", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MsgWrongParameterCount() As String
        Get
            Return ResourceManager.GetString("MsgWrongParameterCount", resourceCulture)
        End Get
    End Property
End Class
