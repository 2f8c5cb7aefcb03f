' Reads and changes one registry key under HKEY_LOCAL_MACHINE, whose path is fixed at
' construction: its values, its owner and its access rules. Every method that touches the key
' opens it with only the access its job needs. It then does one task and closes the key at a
' shared Bailout label, so no handle is kept between calls. The guarded steps do not throw to the
' caller. Every working public method except DumpInfo clears Err on entry and records failures
' there, so callers check Err.Occurred after each call, while DumpInfo writes its failures into
' the returned text. SetOwner builds on IsOwnerTrustedInstaller, which builds on GetOwner.
Option Strict On
Option Explicit On

Imports Microsoft.Win32
Imports System.Security.AccessControl
Imports System.Security.Principal

Public Class RegManager
    ''' <summary>
    ''' Path of the key relative to HKEY_LOCAL_MACHINE, read by every method; only the second
    ''' constructor sets it and nothing changes it afterwards.
    ''' </summary>
    Private m_sRegKey As String = String.Empty
    ''' <summary>
    ''' Holds the errors of the most recent call only, because each method that uses it clears it
    ''' before starting.
    ''' </summary>
    Private m_Err As New Common.ErrorManager
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Chains to the parameterless constructor first, then stores the key path used by all later
    ''' calls.
    ''' </summary>
    Public Sub New(ByVal RegistryKey As String)
        Me.New()
        Me.m_sRegKey = RegistryKey
    End Sub
    Public ReadOnly Property Err() As Common.ErrorManager
        Get
            Return Me.m_Err
        End Get
    End Property
    ''' <summary>
    ''' Builds a multi-line text report of the key's owner, group, rule flags and every access rule,
    ''' one "Rule:" line plus a tab-indented detail line per rule. Errors from the guarded steps end
    ''' the report early with the step name and the exception text, and Err is not touched.
    ''' </summary>
    Public Function DumpInfo() As String
        Dim oRegKey As RegistryKey = Nothing
        Dim oRegAccSec As RegistrySecurity = Nothing
        Dim sb As New System.Text.StringBuilder
        Try
            ' OpenSubKey returns Nothing rather than throwing when the key does not exist, which
            ' is why the Nothing check below is separate from the Catch.
            oRegKey = Registry.LocalMachine.OpenSubKey(Me.m_sRegKey, RegistryKeyPermissionCheck.Default)
        Catch ex As Exception
            sb.AppendLine("OpenRegKey" & vbNewLine & ex.ToString)
            GoTo Bailout
        End Try
        If oRegKey Is Nothing Then
            sb.AppendLine("RegKey nicht gefunden.")
            GoTo Bailout
        End If
        ' Owner and Group must be requested here, together with Access, or GetOwner and GetGroup
        ' below would have nothing to return.
        oRegAccSec = oRegKey.GetAccessControl(AccessControlSections.Access Or AccessControlSections.Owner Or AccessControlSections.Group)
        Dim ntOwner As NTAccount
        Try
            ntOwner = DirectCast(oRegAccSec.GetOwner(GetType(NTAccount)), NTAccount)
        Catch ex As Exception
            sb.AppendLine("GetOwner" & vbNewLine & ex.ToString)
            GoTo Bailout
        End Try
        If ntOwner Is Nothing Then
            sb.AppendLine("Owner konnte nicht ermittelt werden.")
        End If
        ' Translate turns the account name back into its SID, so each principal is shown both
        ' ways.
        sb.AppendLine(String.Format("Owner: NTAccount({0}) SID({1})", ntOwner.Value, ntOwner.Translate(GetType(SecurityIdentifier))))
        Dim ntGroup As NTAccount
        Try
            ntGroup = DirectCast(oRegAccSec.GetGroup(GetType(NTAccount)), NTAccount)
        Catch ex As Exception
            sb.AppendLine("GetGroup" & vbNewLine & ex.ToString)
            GoTo Bailout
        End Try
        If ntGroup Is Nothing Then
            sb.AppendLine("Group konnte nicht ermittelt werden.")
        End If
        sb.AppendLine(String.Format("Group: NTAccount({0}) SID({1})", ntGroup.Value, ntGroup.Translate(GetType(SecurityIdentifier))))
        sb.AppendLine(String.Format("AccessRightType: {0}", oRegAccSec.AccessRightType.ToString))
        sb.AppendLine(String.Format("AreAccessRulesCanonical: {0}", oRegAccSec.AreAccessRulesCanonical))
        sb.AppendLine(String.Format("AreAccessRulesProtected: {0}", oRegAccSec.AreAccessRulesProtected))
        ' Includes explicit and inherited rules, with identities translated to account names
        ' so they can be cast to NTAccount below. A SID that names no account makes the translation
        ' throw, which is reported in the text like the other failures.
        Dim oAcl As AuthorizationRuleCollection
        Try
            oAcl = oRegAccSec.GetAccessRules(True, True, GetType(NTAccount))
        Catch ex As Exception
            sb.AppendLine("GetAccessRules" & vbNewLine & ex.ToString)
            GoTo Bailout
        End Try
        ' Each rule's IdentityReference is an NTAccount because GetAccessRules was asked for that
        ' type, so the DirectCast holds.
        For Each oRule As RegistryAccessRule In oAcl
            Dim nt As NTAccount = DirectCast(oRule.IdentityReference, NTAccount)
            sb.AppendLine(String.Format("Rule: NTAccount({0}) SID({1})", nt.Value, nt.Translate(GetType(SecurityIdentifier))))
            ' Produces a line like "<tab>Explicit<tab>Allow:<tab>FullControl"; IIf picks the label
            ' from IsInherited and the rights go through ConvertRegistryRightToText.
            sb.AppendLine(String.Format(vbTab & "{0}" & vbTab & "{1}:" & vbTab & "{2}", IIf(oRule.IsInherited, "Inherited", "Explicit"), oRule.AccessControlType, ConvertRegistryRightToText(oRule.RegistryRights)))
        Next
' All exits, early or normal, pass here so the key handle is closed once the report text is
' complete.
Bailout:
        If oRegKey IsNot Nothing Then
            oRegKey.Close()
        End If
        Return sb.ToString
    End Function
    ''' <summary>
    ''' Grants the user running the process full control of the key, adding to the rules already
    ''' present.
    ''' </summary>
    Public Sub AddCurrentUser()
        Dim oRegKey As RegistryKey = Nothing
        Me.m_Err.Clear()
        Try
            ' Only ChangePermissions is requested, which is enough to rewrite the access list
            ' without read or write access to the values.
            oRegKey = Registry.LocalMachine.OpenSubKey(Me.m_sRegKey, RegistryKeyPermissionCheck.ReadWriteSubTree, RegistryRights.ChangePermissions)
        Catch ex As Exception
            Me.m_Err.Add(ex, ResRegManager.MsgErrorWhileOpenRegKey, Me.m_sRegKey)
            GoTo Bailout
        End Try
        If oRegKey Is Nothing Then
            Me.m_Err.Add(ResRegManager.MsgCantFindRegKey, Me.m_sRegKey)
            GoTo Bailout
        End If
        Dim oCurrentUser As SecurityIdentifier = WindowsIdentity.GetCurrent.User
        Dim oSec As RegistrySecurity = oRegKey.GetAccessControl(AccessControlSections.Access)
        ' ContainerInherit with PropagationFlags.None makes the rule apply to this key and be
        ' inherited by its subkeys.
        Dim oRule As New RegistryAccessRule(oCurrentUser, RegistryRights.FullControl, InheritanceFlags.ContainerInherit, PropagationFlags.None, AccessControlType.Allow)
        ' AddAccessRule merges with any existing allow rule for the same user instead of replacing
        ' it; SetAccessControl is what writes the change to the key.
        oSec.AddAccessRule(oRule)
        Try
            oRegKey.SetAccessControl(oSec)
        Catch ex As Exception
            Me.m_Err.Add(ex, ResRegManager.MsgErrorWhileSettingAccessControlForCurrentUser)
        End Try
Bailout:
        If oRegKey IsNot Nothing Then
            oRegKey.Close()
        End If
    End Sub
    ''' <summary>
    ''' Writes a named value, choosing the registry type from the runtime type of Value: a String
    ''' becomes a string value and an Int32 a DWORD. Any other type is recorded in Err and nothing
    ''' is written.
    ''' </summary>
    Public Sub SetValue(ByVal Name As String, ByVal Value As Object)
        Dim oRegKey As RegistryKey = Nothing
        Me.m_Err.Clear()
        Try
            oRegKey = Registry.LocalMachine.OpenSubKey(Me.m_sRegKey, RegistryKeyPermissionCheck.ReadWriteSubTree)
        Catch ex As Exception
            Me.m_Err.Add(ex, ResRegManager.MsgErrorWhileOpenRegKey, Me.m_sRegKey)
            GoTo Bailout
        End Try
        If oRegKey Is Nothing Then
            Me.m_Err.Add(ResRegManager.MsgCantFindRegKey, Me.m_sRegKey)
            GoTo Bailout
        End If
        Dim oValueType As RegistryValueKind
        ' Matching is done on the full type name, so for example a Long (System.Int64) falls to
        ' Case Else rather than being narrowed.
        Select Case Value.GetType.ToString
            Case "System.String"
                oValueType = RegistryValueKind.String
            Case "System.Integer", "System.Int32"
                oValueType = RegistryValueKind.DWord
            Case Else
                Me.m_Err.Add(ResRegManager.MsgObjectTypeNotSupported, Value.GetType.ToString)
                GoTo Bailout
        End Select
        Try
            oRegKey.SetValue(Name, Value, oValueType)
        Catch ex As Exception
            Me.m_Err.Add(ex, ResRegManager.MsgErrorWhileSettingValue, Name)
        End Try
Bailout:
        If oRegKey IsNot Nothing Then
            oRegKey.Close()
        End If
    End Sub
    ''' <summary>
    ''' Reads a named value and returns DefaultValue when the key exists but the value does not.
    ''' </summary>
    Public Function GetValue(ByVal Name As String, ByVal DefaultValue As Object) As Object
        Dim oRet As Object
        Dim oRegKey As RegistryKey = Nothing
        Me.m_Err.Clear()
        ' If the key cannot be opened, the method returns -1 rather than DefaultValue, so callers
        ' must also check Err to tell the cases apart.
        oRet = -1
        Try
            oRegKey = Registry.LocalMachine.OpenSubKey(Me.m_sRegKey, RegistryKeyPermissionCheck.ReadSubTree)
        Catch ex As Exception
            Me.m_Err.Add(ex, ResRegManager.MsgErrorWhileOpenRegKey, Me.m_sRegKey)
            GoTo Bailout
        End Try
        If oRegKey Is Nothing Then
            Me.m_Err.Add(ResRegManager.MsgCantFindRegKey, Me.m_sRegKey)
            GoTo Bailout
        End If
        Try
            ' Any exception while reading leaves oRet at -1 and records the error.
            oRet = oRegKey.GetValue(Name, DefaultValue)
        Catch ex As Exception
            Me.m_Err.Add(ex, ResRegManager.MsgErrorWhileGettingValue, Name)
        End Try
Bailout:
        If oRegKey IsNot Nothing Then
            oRegKey.Close()
        End If
        Return oRet
    End Function
    ''' <summary>
    ''' Returns the owner of the key as an account name, or an empty string after any recorded
    ''' error.
    ''' </summary>
    Public Function GetOwner() As String
        Dim sRet As String
        Dim oRegKey As RegistryKey = Nothing
        Dim oRegAccSec As RegistrySecurity = Nothing
        Dim oNTAccount As NTAccount
        Me.m_Err.Clear()
        sRet = String.Empty
        Try
            ' ExecuteKey is a read-level right; it is enough to read the owner, and this works
            ' even when the caller may not change the key.
            oRegKey = Registry.LocalMachine.OpenSubKey(Me.m_sRegKey, RegistryKeyPermissionCheck.ReadSubTree, RegistryRights.ExecuteKey)
        Catch ex As Exception
            Me.m_Err.Add(ex, ResRegManager.MsgErrorWhileOpenRegKey, Me.m_sRegKey)
            GoTo Bailout
        End Try
        If oRegKey Is Nothing Then
            Me.m_Err.Add(ResRegManager.MsgCantFindRegKey, Me.m_sRegKey)
            GoTo Bailout
        End If
        Try
            ' Only the Owner section is fetched, since nothing else is needed here.
            oRegAccSec = oRegKey.GetAccessControl(AccessControlSections.Owner)
        Catch ex As Exception
            Me.m_Err.Add(ex, ResRegManager.MsgErrorWhileGettingAccessControlFromRegKey, Me.m_sRegKey)
            GoTo Bailout
        End Try
        If oRegAccSec Is Nothing Then
            Me.m_Err.Add(ResRegManager.MsgCantGetAccessControlFromRegKey, Me.m_sRegKey)
            GoTo Bailout
        End If
        Try
            oNTAccount = DirectCast(oRegAccSec.GetOwner(GetType(NTAccount)), NTAccount)
        Catch ex As Exception
            Me.m_Err.Add(ex, ResRegManager.MsgErrorWhileGettingOwnerOfRegKey, Me.m_sRegKey)
            GoTo Bailout
        End Try
        If oNTAccount Is Nothing Then
            Me.m_Err.Add(ResRegManager.MsgCantGetOwnerOfRegKey, Me.m_sRegKey)
            GoTo Bailout
        End If
        ' NTAccount.Value is in DOMAIN\name form, which is the form compared against in
        ' IsOwnerTrustedInstaller.
        sRet = oNTAccount.Value
Bailout:
        If oRegKey IsNot Nothing Then
            oRegKey.Close()
        End If
        Return sRet
    End Function
    ''' <summary>
    ''' Returns True only when the owner was read without error and matches the installer account
    ''' name, ignoring case; it returns False on any error, so check Err to separate "not the owner"
    ''' from "could not read".
    ''' </summary>
    Public Function IsOwnerTrustedInstaller() As Boolean
        Dim bRet As Boolean

        Me.m_Err.Clear()
        ' GetOwner clears Err again itself, so Err now reflects only the owner lookup.
        Dim sOwner = Me.GetOwner
        If Me.Err.Occurred Then
            Return False
        End If
        bRet = String.Compare(sOwner, ResRegManager.ConstNTUserTrustedInstaller, True) = 0
        Return bRet
    End Function
    ''' <summary>
    ''' Sets the key's owner to the installer service account when TrustedInstaller is True,
    ''' otherwise to the built-in Administrators group SID. The process must be able to hold the
    ''' ownership and restore privileges for the change to succeed.
    ''' </summary>
    Public Sub SetOwner(ByVal TrustedInstaller As Boolean)
        Dim oRegKey As RegistryKey = Nothing
        Dim oRegAccSec As RegistrySecurity = Nothing
        Dim oReference As IdentityReference
        Me.m_Err.Clear()
        ' If the owner is already the installer service and that is what is requested, nothing
        ' is changed. Every other case goes on to set the owner, so an error from reading the
        ' owner is cleared and only the steps below decide the outcome.
        If Me.IsOwnerTrustedInstaller() Then
            If Me.Err.Occurred Then
                GoTo Bailout
            End If
            If TrustedInstaller Then
                GoTo Bailout
            End If
        End If
        Me.m_Err.Clear()
        Try
            ' The ownership privilege lets the process take a key it has no rights to, and the
            ' restore privilege lets it assign an owner other than itself. Both are requested
            ' before the key is opened, and a failure of either stops the method.
            AdjPriv.EnablePrivilege(System.Diagnostics.Process.GetCurrentProcess.Handle.ToInt32, ResRegManager.ConstPrivilegeOwnership, False)
        Catch ex As Exception
            Me.m_Err.Add(ex, ResRegManager.MsgErrorWhileEnablePrivilege, ResRegManager.ConstPrivilegeOwnership)
            GoTo Bailout
        End Try
        Try
            AdjPriv.EnablePrivilege(System.Diagnostics.Process.GetCurrentProcess.Handle.ToInt32, ResRegManager.ConstPrivilegeRestore, False)
        Catch ex As Exception
            Me.m_Err.Add(ex, ResRegManager.MsgErrorWhileEnablePrivilege, ResRegManager.ConstPrivilegeRestore)
            GoTo Bailout
        End Try
        Try
            ' TakeOwnership is the only right needed to write a new owner; without the privileges
            ' above this open can fail.
            oRegKey = Registry.LocalMachine.OpenSubKey(Me.m_sRegKey, RegistryKeyPermissionCheck.ReadWriteSubTree, RegistryRights.TakeOwnership)
        Catch ex As Exception
            Me.m_Err.Add(ex, ResRegManager.MsgErrorWhileOpenRegKey, Me.m_sRegKey)
            GoTo Bailout
        End Try
        If oRegKey Is Nothing Then
            Me.m_Err.Add(ResRegManager.MsgCantFindRegKey, Me.m_sRegKey)
            GoTo Bailout
        End If
        Try
            ' AccessControlSections.None yields a descriptor that carries no rules, so
            ' SetAccessControl below writes only the owner and leaves the existing access list as
            ' it is.
            oRegAccSec = oRegKey.GetAccessControl(AccessControlSections.None)
        Catch ex As Exception
            Me.Err.Add(ex, ResRegManager.MsgErrorWhileGettingAccessControlFromRegKey, Me.m_sRegKey)
            GoTo Bailout
        End Try
        If oRegAccSec Is Nothing Then
            Me.Err.Add(ResRegManager.MsgCantGetAccessControlFromRegKey, Me.m_sRegKey)
            GoTo Bailout
        End If
        If TrustedInstaller Then
            oReference = New NTAccount("NT SERVICE", "TrustedInstaller")
        Else
            ' ConstSIDAdministratorGroup is S-1-5-32-544, the well-known SID of the built-in
            ' Administrators group; using the SID instead of a name also works on Windows
            ' versions with localized group names.
            oReference = New SecurityIdentifier(ResRegManager.ConstSIDAdministratorGroup)
        End If
        ' An NTAccount is accepted here as well as a SecurityIdentifier; the name is resolved to a
        ' SID when the descriptor is written.
        oRegAccSec.SetOwner(oReference)
        Try
            oRegKey.SetAccessControl(oRegAccSec)
        Catch ex As Exception
            Me.m_Err.Add(ex, ResRegManager.MsgErrorWhileSettingRegKeyOwner, Me.m_sRegKey)
            GoTo Bailout
        End Try
Bailout:
        If oRegKey IsNot Nothing Then
            oRegKey.Close()
        End If
    End Sub
    ''' <summary>
    ''' Gives the Administrators group full control of the key and its subkeys.
    ''' </summary>
    Public Sub SetAdministratorsFullAccess()
        Dim oRegKey As RegistryKey = Nothing
        Dim oRegAccSec As RegistrySecurity = Nothing
        Me.m_Err.Clear()
        Try
            oRegKey = Registry.LocalMachine.OpenSubKey(Me.m_sRegKey, RegistryKeyPermissionCheck.ReadWriteSubTree, RegistryRights.ChangePermissions)
        Catch ex As Exception
            Me.m_Err.Add(ex, ResRegManager.MsgErrorWhileOpenRegKey, Me.m_sRegKey)
            GoTo Bailout
        End Try
        If oRegKey Is Nothing Then
            Me.m_Err.Add(ResRegManager.MsgCantFindRegKey, Me.m_sRegKey)
            GoTo Bailout
        End If
        Try
            oRegAccSec = oRegKey.GetAccessControl(AccessControlSections.Access)
        Catch ex As Exception
            Me.Err.Add(ex, ResRegManager.MsgErrorWhileGettingAccessControlFromRegKey, Me.m_sRegKey)
            GoTo Bailout
        End Try
        If oRegAccSec Is Nothing Then
            Me.Err.Add(ResRegManager.MsgCantGetAccessControlFromRegKey, Me.m_sRegKey)
            GoTo Bailout
        End If
        Dim oAdminGroup As New SecurityIdentifier(ResRegManager.ConstSIDAdministratorGroup)
        Dim oRule As New RegistryAccessRule(oAdminGroup, RegistryRights.FullControl, InheritanceFlags.ContainerInherit, PropagationFlags.None, AccessControlType.Allow)
        ' ResetAccessRule removes every existing rule for the group, allow or deny, before adding
        ' this one. This differs from the AddAccessRule merge in AddCurrentUser, so a prior deny
        ' for administrators is dropped.
        oRegAccSec.ResetAccessRule(oRule)
        Try
            oRegKey.SetAccessControl(oRegAccSec)
        Catch ex As Exception
            Me.m_Err.Add(ex, ResRegManager.MsgErrorWhileSettingAccessControlForAdminGroup)
        End Try
Bailout:
        If oRegKey IsNot Nothing Then
            oRegKey.Close()
        End If
    End Sub
    ''' <summary>
    ''' Turns a rights mask into text for DumpInfo: a combined right that exactly equals one of the
    ''' four named sets is shown by its name, and any other mask is split into its individual bits.
    ''' </summary>
    Private Function ConvertRegistryRightToText(ByVal Value As RegistryRights) As String
        Dim sRet As String = String.Empty
        ' Select Case needs an exact match, so a mask such as FullControl plus one extra bit falls
        ' to Case Else.
        Select Case Value
            Case RegistryRights.FullControl, _
                RegistryRights.ReadKey, _
                RegistryRights.WriteKey, _
                RegistryRights.ExecuteKey
                sRet = [Enum].GetName(GetType(RegistryRights), Value)
            ' Each bit present adds its name and a space, in this fixed order. For example, a mask
            ' of 3 (QueryValues 1 + SetValue 2) gives "QueryValues SetValue " before trimming.
            Case Else
                If (Value And RegistryRights.QueryValues) = RegistryRights.QueryValues Then
                    sRet &= [Enum].GetName(GetType(RegistryRights), RegistryRights.QueryValues) & " "
                End If
                If (Value And RegistryRights.SetValue) = RegistryRights.SetValue Then
                    sRet &= [Enum].GetName(GetType(RegistryRights), RegistryRights.SetValue) & " "
                End If
                If (Value And RegistryRights.CreateSubKey) = RegistryRights.CreateSubKey Then
                    sRet &= [Enum].GetName(GetType(RegistryRights), RegistryRights.CreateSubKey) & " "
                End If
                If (Value And RegistryRights.EnumerateSubKeys) = RegistryRights.EnumerateSubKeys Then
                    sRet &= [Enum].GetName(GetType(RegistryRights), RegistryRights.EnumerateSubKeys) & " "
                End If
                If (Value And RegistryRights.Notify) = RegistryRights.Notify Then
                    sRet &= [Enum].GetName(GetType(RegistryRights), RegistryRights.Notify) & " "
                End If
                If (Value And RegistryRights.CreateLink) = RegistryRights.CreateLink Then
                    sRet &= [Enum].GetName(GetType(RegistryRights), RegistryRights.CreateLink) & " "
                End If
                If (Value And RegistryRights.Delete) = RegistryRights.Delete Then
                    sRet &= [Enum].GetName(GetType(RegistryRights), RegistryRights.Delete) & " "
                End If
                If (Value And RegistryRights.ReadPermissions) = RegistryRights.ReadPermissions Then
                    sRet &= [Enum].GetName(GetType(RegistryRights), RegistryRights.ReadPermissions) & " "
                End If
                If (Value And RegistryRights.ChangePermissions) = RegistryRights.ChangePermissions Then
                    sRet &= [Enum].GetName(GetType(RegistryRights), RegistryRights.ChangePermissions) & " "
                End If
                If (Value And RegistryRights.TakeOwnership) = RegistryRights.TakeOwnership Then
                    sRet &= [Enum].GetName(GetType(RegistryRights), RegistryRights.TakeOwnership) & " "
                End If
        End Select
        ' When no listed bit is set, the raw mask is shown in hex with a "$" prefix, so a mask of
        ' 0 yields "$0".
        If sRet = String.Empty Then
            sRet = "$" & Hex(CInt(Value))
        End If
        Return sRet.Trim
    End Function
End Class
