Option Strict On
Option Explicit On



<System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
 System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Friend Class ResRegManager
    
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
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("RegFix.ResRegManager", GetType(ResRegManager).Assembly)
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
    
    Friend Shared ReadOnly Property ConstNTUserTrustedInstaller() As String
        Get
            Return ResourceManager.GetString("ConstNTUserTrustedInstaller", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ConstPrivilegeOwnership() As String
        Get
            Return ResourceManager.GetString("ConstPrivilegeOwnership", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ConstPrivilegeRestore() As String
        Get
            Return ResourceManager.GetString("ConstPrivilegeRestore", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property ConstSIDAdministratorGroup() As String
        Get
            Return ResourceManager.GetString("ConstSIDAdministratorGroup", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MsgCantFindRegKey() As String
        Get
            Return ResourceManager.GetString("MsgCantFindRegKey", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MsgCantGetAccessControlFromRegKey() As String
        Get
            Return ResourceManager.GetString("MsgCantGetAccessControlFromRegKey", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MsgCantGetOwnerOfRegKey() As String
        Get
            Return ResourceManager.GetString("MsgCantGetOwnerOfRegKey", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MsgErrorWhileEnablePrivilege() As String
        Get
            Return ResourceManager.GetString("MsgErrorWhileEnablePrivilege", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MsgErrorWhileGettingAccessControlFromRegKey() As String
        Get
            Return ResourceManager.GetString("MsgErrorWhileGettingAccessControlFromRegKey", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MsgErrorWhileGettingOwnerOfRegKey() As String
        Get
            Return ResourceManager.GetString("MsgErrorWhileGettingOwnerOfRegKey", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MsgErrorWhileGettingValue() As String
        Get
            Return ResourceManager.GetString("MsgErrorWhileGettingValue", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MsgErrorWhileOpenRegKey() As String
        Get
            Return ResourceManager.GetString("MsgErrorWhileOpenRegKey", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MsgErrorWhileSettingAccessControlForAdminGroup() As String
        Get
            Return ResourceManager.GetString("MsgErrorWhileSettingAccessControlForAdminGroup", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MsgErrorWhileSettingAccessControlForCurrentUser() As String
        Get
            Return ResourceManager.GetString("MsgErrorWhileSettingAccessControlForCurrentUser", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MsgErrorWhileSettingRegKeyOwner() As String
        Get
            Return ResourceManager.GetString("MsgErrorWhileSettingRegKeyOwner", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MsgErrorWhileSettingValue() As String
        Get
            Return ResourceManager.GetString("MsgErrorWhileSettingValue", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property MsgObjectTypeNotSupported() As String
        Get
            Return ResourceManager.GetString("MsgObjectTypeNotSupported", resourceCulture)
        End Get
    End Property
End Class
