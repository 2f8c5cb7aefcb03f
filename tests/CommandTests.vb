Public Class CommandTests
    Private Shared Function Run(ParamArray Args() As String) As String
        Dim oOut As New IO.StringWriter
        Dim oConsole = Console.Out
        Console.SetOut(oOut)
        Try
            Command.Main(Args)
        Finally
            Console.SetOut(oConsole)
        End Try
        Return oOut.ToString
    End Function

    <Fact>
    Public Sub FixAccessOnMissingKeyIsNotFixedAndTellsWhy()
        Dim sKey = "SOFTWARE\RegFixCommandTests\Missing"
        Dim sOut = Run("/FixAccess", sKey)
        Assert.Contains(String.Format(ResCommand.MsgErrorWhileCommand, ResCommand.cmdFixAccess), sOut)
        Assert.Contains(String.Format(ResRegManager.MsgCantFindRegKey, sKey), sOut)
        Assert.Contains(String.Format(ResCommand.MsgRegistryKeyNotFixed, sKey), sOut)
        Assert.DoesNotContain(String.Format(ResCommand.MsgRegistryKeyFixed, sKey), sOut)
    End Sub

    <Fact>
    Public Sub ArgumentMistakesEachGiveTheirOwnMessage()
        Assert.Equal(ResCommand.MsgNoCommands & Environment.NewLine, Run())
        Assert.Equal(String.Format(ResCommand.MsgWrongCommand, "/Nonsense") & Environment.NewLine, Run("/Nonsense", "SOFTWARE"))
        Assert.Equal(String.Format(ResCommand.MsgWrongParameterCount, "/fixaccess") & Environment.NewLine, Run("/fixaccess"))
    End Sub
End Class
