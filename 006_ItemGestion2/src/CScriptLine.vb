''' <summary>
''' Holds a single line of script text in its Line property.
''' </summary>
Public Class CScriptLine
    Protected xLine As String

    Public Property Line() As String
        Get
            Return Me.xLine
        End Get
        Set(ByVal Value As String)
            Me.xLine = Value
        End Set
    End Property

    Public Sub New()

    End Sub
End Class
