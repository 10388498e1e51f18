''' <summary>
''' Stores a tag's name and value as strings behind plain read/write properties with no checks.
''' </summary>
Public Class CTag
    Inherits CScriptObj

    Protected xName As String
    Protected xValue As String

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
