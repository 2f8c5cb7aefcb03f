Namespace Common
    ''' <summary>
    ''' Holds the errors of the latest operation, each message formatted with its values and
    ''' followed by the message of the exception that caused it, where there is one.
    ''' </summary>
    Public Class ErrorManager
        Private m_Errors As New List(Of String)
        Public Sub Clear()
            Me.m_Errors.Clear()
        End Sub
        Public Sub Add(ByVal Message As String, ByVal ParamArray Values() As Object)
            Me.m_Errors.Add(String.Format(Message, Values))
        End Sub
        Public Sub Add(ByVal Ex As Exception, ByVal Message As String, ByVal ParamArray Values() As Object)
            Me.m_Errors.Add(String.Format(Message, Values) & " " & Ex.Message)
        End Sub
        Public ReadOnly Property Occurred() As Boolean
            Get
                Return Me.m_Errors.Count > 0
            End Get
        End Property
        Public Overrides Function ToString() As String
            Return String.Join(vbNewLine, Me.m_Errors)
        End Function
    End Class
End Namespace
