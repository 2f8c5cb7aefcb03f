''' <summary>
''' The program's start: carries out the command given on the command line and writes its
''' outcome to the console.
''' </summary>
Module Command
    Public Sub Main(ByVal Args() As String)
        Try
            If Args.Length = 0 Then
                Console.WriteLine(ResCommand.MsgNoCommands)
                Return
            End If
            If String.Compare(Args(0), ResCommand.ConstCommandIdentifier & ResCommand.cmdFixAccess, True) <> 0 Then
                Console.WriteLine(ResCommand.MsgWrongCommand, Args(0))
                Return
            End If
            If Args.Length <> 2 Then
                Console.WriteLine(ResCommand.MsgWrongParameterCount, Args(0))
                Return
            End If
            FixAccess(Args(1))
        Catch ex As Exception
            Console.WriteLine(ResCommand.MsgUnexpectedErrorOccurred, ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Makes Administrators the owner of the key under HKEY_LOCAL_MACHINE, then grants them
    ''' full control, which needs the ownership first.
    ''' </summary>
    Private Sub FixAccess(ByVal RegistryKey As String)
        Dim oRegManager As New RegManager(RegistryKey)
        oRegManager.SetOwner(False)
        If Not oRegManager.Err.Occurred Then
            oRegManager.SetAdministratorsFullAccess()
        End If
        If oRegManager.Err.Occurred Then
            Console.WriteLine(ResCommand.MsgErrorWhileCommand, ResCommand.cmdFixAccess)
            Console.WriteLine(oRegManager.Err.ToString)
            Console.WriteLine(ResCommand.MsgRegistryKeyNotFixed, RegistryKey)
        Else
            Console.WriteLine(ResCommand.MsgRegistryKeyFixed, RegistryKey)
        End If
    End Sub
End Module
