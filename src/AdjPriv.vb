''' <summary>
''' Enables or disables a privilege in the access token of a process through advapi32. Every
''' failing call throws a Win32Exception that carries the system's error.
''' </summary>
Friend Class AdjPriv
    Private Const TOKEN_QUERY As Integer = &H8
    Private Const TOKEN_ADJUST_PRIVILEGES As Integer = &H20
    Private Const SE_PRIVILEGE_ENABLED As Integer = &H2
    Private Const ERROR_SUCCESS As Integer = 0
    ' TOKEN_PRIVILEGES with exactly one LUID_AND_ATTRIBUTES entry; Pack 4 keeps the LUID at
    ' offset 4, as Windows lays it out.
    <StructLayout(LayoutKind.Sequential, Pack:=4)>
    Private Structure TokenPrivileges
        Public PrivilegeCount As Integer
        Public Luid As Long
        Public Attributes As Integer
    End Structure
    <DllImport("advapi32.dll", SetLastError:=True)>
    Private Shared Function OpenProcessToken(ByVal ProcessHandle As IntPtr, ByVal DesiredAccess As Integer, ByRef TokenHandle As IntPtr) As Boolean
    End Function
    <DllImport("advapi32.dll", SetLastError:=True, CharSet:=CharSet.Unicode)>
    Private Shared Function LookupPrivilegeValue(ByVal SystemName As String, ByVal Name As String, ByRef Luid As Long) As Boolean
    End Function
    <DllImport("advapi32.dll", SetLastError:=True)>
    Private Shared Function AdjustTokenPrivileges(ByVal TokenHandle As IntPtr, ByVal DisableAllPrivileges As Boolean, ByRef NewState As TokenPrivileges, ByVal BufferLength As Integer, ByVal PreviousState As IntPtr, ByVal ReturnLength As IntPtr) As Boolean
    End Function
    <DllImport("kernel32.dll", SetLastError:=True)>
    Private Shared Function CloseHandle(ByVal Handle As IntPtr) As Boolean
    End Function
    Public Shared Sub EnablePrivilege(ByVal ProcessHandle As Integer, ByVal Privilege As String, ByVal Disable As Boolean)
        Dim hToken As IntPtr = IntPtr.Zero
        Dim oState As New TokenPrivileges
        If Not OpenProcessToken(New IntPtr(ProcessHandle), TOKEN_ADJUST_PRIVILEGES Or TOKEN_QUERY, hToken) Then
            Throw New Win32Exception
        End If
        Try
            oState.PrivilegeCount = 1
            oState.Attributes = If(Disable, 0, SE_PRIVILEGE_ENABLED)
            If Not LookupPrivilegeValue(Nothing, Privilege, oState.Luid) Then
                Throw New Win32Exception
            End If
            ' AdjustTokenPrivileges also succeeds when the token lacks the privilege; only the
            ' last error, ERROR_NOT_ALL_ASSIGNED then, tells that nothing was changed.
            If Not AdjustTokenPrivileges(hToken, False, oState, 0, IntPtr.Zero, IntPtr.Zero) OrElse Marshal.GetLastWin32Error <> ERROR_SUCCESS Then
                Throw New Win32Exception
            End If
        Finally
            CloseHandle(hToken)
        End Try
    End Sub
End Class
