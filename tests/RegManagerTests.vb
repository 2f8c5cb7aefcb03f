''' <summary>
''' Runs on a key of its own under HKEY_LOCAL_MACHINE, made before each test and deleted after.
''' </summary>
Public Class RegManagerTests
    Implements IDisposable
    Private Const TestKey As String = "SOFTWARE\RegFixCommandTests"
    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test gets its own manager with an empty
    ''' error list.
    ''' </summary>
    Private ReadOnly m_Manager As New RegManager(TestKey)

    Public Sub New()
        ' Close frees the handle from CreateSubKey while the key stays.
        Registry.LocalMachine.CreateSubKey(TestKey).Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Passing False keeps Dispose from throwing when the key is already gone.
        Registry.LocalMachine.DeleteSubKeyTree(TestKey, False)
    End Sub

    <Fact>
    Public Sub SetValueThenGetValueGivesBackStringAndInteger()
        m_Manager.SetValue("Text", "Wert")
        m_Manager.SetValue("Number", 42)
        Assert.Equal("Wert", m_Manager.GetValue("Text", Nothing))
        Assert.Equal(42, m_Manager.GetValue("Number", Nothing))
        Assert.False(m_Manager.Err.Occurred)
    End Sub

    <Fact>
    Public Sub SetValueRefusesOtherTypesAndWritesNothing()
        m_Manager.SetValue("Flag", True)
        Assert.True(m_Manager.Err.Occurred)
        ' The exact match shows that only one error was recorded, formatted with the type's full
        ' name.
        Assert.Equal(String.Format(ResRegManager.MsgObjectTypeNotSupported, "System.Boolean"), m_Manager.Err.ToString)
        Assert.Equal("missing", m_Manager.GetValue("Flag", "missing"))
    End Sub

    <Fact>
    Public Sub GetValueGivesDefaultForMissingValueAndMinusOneForMissingKey()
        Assert.Equal("default", m_Manager.GetValue("Absent", "default"))
        Assert.False(m_Manager.Err.Occurred)
        Dim oMissing As New RegManager(TestKey & "\Missing")
        ' A missing key yields -1 instead of the given default, and the error names the full key
        ' path.
        Assert.Equal(-1, oMissing.GetValue("Absent", "default"))
        Assert.Equal(String.Format(ResRegManager.MsgCantFindRegKey, TestKey & "\Missing"), oMissing.Err.ToString)
    End Sub
End Class
