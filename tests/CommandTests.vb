''' <summary>
''' Runs the entry point with chosen arguments and checks its console text. Run swaps Console.Out
''' for a StringWriter and restores it in Finally, even if Main throws.
''' </summary>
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
        ' Both newline kinds are split and empty entries dropped; the middle line holds error
        ' details and is not compared.
        Dim sLines = Run("/FixAccess", sKey).Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        ' Only the step that stopped the job is given as the reason, not the owner lookup before it.
        Assert.Equal(3, sLines.Length)
        Assert.Equal(String.Format(ResCommand.MsgErrorWhileCommand, ResCommand.cmdFixAccess), sLines(0))
        Assert.Equal(String.Format(ResCommand.MsgRegistryKeyNotFixed, sKey), sLines(2))
    End Sub

    <Fact>
    Public Sub ArgumentMistakesEachGiveTheirOwnMessage()
        Assert.Equal(ResCommand.MsgNoCommands & Environment.NewLine, Run())
        Assert.Equal(String.Format(ResCommand.MsgWrongCommand, "/Nonsense") & Environment.NewLine, Run("/Nonsense", "SOFTWARE"))
        ' Lowercase "/fixaccess" passes the case-insensitive command check, so the parameter count
        ' is reported.
        Assert.Equal(String.Format(ResCommand.MsgWrongParameterCount, "/fixaccess") & Environment.NewLine, Run("/fixaccess"))
    End Sub
End Class
