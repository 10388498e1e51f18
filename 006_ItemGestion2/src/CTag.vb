''' <summary>
''' Holds a name and value string pair as a script object; both properties only read and write the
''' protected fields, which stay Nothing until set.
''' </summary>
Public Class CTag
    Inherits CScriptObj

    Protected xName As String
    Protected xValue As String

    Public Sub New()

    End Sub

    Public Property Name() As String
        Get
            Return xName
        End Get
        Set(ByVal Value As String)
            xName = Value
        End Set
    End Property

    Public Property Value() As String
        Get
            Return xValue
        End Get
        Set(ByVal Value As String)
            xValue = Value
        End Set
    End Property

End Class
