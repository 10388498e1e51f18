''' <summary>
''' Plain data holder for one entry of an anim: its row ID, text, GM name, GM-only flag, timestamp
''' and a back-reference to the owning CAnim. CAnim sets these fields when it loads entries in
''' GetAnim. It reads ID, Texte, GM and GMOnly when it updates or deletes a row; this class does no
''' database work itself.
''' </summary>
Public Class CAnimData

    Private xID As Integer
    Private xAnim As CAnim
    Private xTexte As String
    Private xGM As String
    Private xGMOnly As Boolean
    Private xDate As DateTime

    Public Property Texte() As String
        Get
            Return xTexte
        End Get
        Set(ByVal Value As String)
            xTexte = Value
        End Set
    End Property
    Public Property GM() As String
        Get
            Return xGM
        End Get
        Set(ByVal Value As String)
            xGM = Value
        End Set
    End Property
    Public Property ID() As Integer
        Get
            Return xID
        End Get
        Set(ByVal Value As Integer)
            xID = Value
        End Set
    End Property
    Public Property Anim() As CAnim
        Get
            Return xAnim
        End Get
        Set(ByVal Value As CAnim)
            xAnim = Value
        End Set
    End Property
    Public Property GMOnly() As Boolean
        Get
            Return xGMOnly
        End Get
        Set(ByVal Value As Boolean)
            xGMOnly = Value
        End Set
    End Property
    Public Property [Date]() As DateTime
        Get
            Return xDate
        End Get
        Set(ByVal value As DateTime)
            xDate = value
        End Set
    End Property
End Class
