''' <summary>
''' Holds one user's session state: whether they are logged in, their login name, numeric login ID,
''' nickname and an in-game level. IsPlayer and IsGm each write both role flags together, so once
''' either setter has run exactly one flag is True. Setting IsPlayer to False makes the token a GM,
''' and setting IsGm to False makes it a player. Until one of those setters is called, both flags
''' read False.
''' </summary>
Public Class CAccessToken
    Private xIsLogged As Boolean
    Private xIsPlayer As Boolean
    Private xIsGM As Boolean
    Private xLoginID As Integer
    Private xNickName As String
    Private xLogin As String
    ''' <summary>
    ''' Starts at 1, so a new token reports level 1 until a caller assigns something else.
    ''' </summary>
    Private xInGamePlevel As Integer = 1

    Public Property IsPlayer() As Boolean
        Get
            Return xIsPlayer
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                xIsPlayer = True
                xIsGM = False
            Else
                xIsPlayer = False
                xIsGM = True
            End If
        End Set
    End Property
    Public Property IsLogged() As Boolean
        Get
            Return xIsLogged
        End Get
        Set(ByVal Value As Boolean)
            xIsLogged = Value
        End Set
    End Property
    Public Property IsGm() As Boolean
        Get
            Return xIsGM
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                xIsPlayer = False
                xIsGM = True
            Else
                xIsPlayer = True
                xIsGM = False
            End If
        End Set
    End Property
    Public Property LoginID() As Integer
        Get
            Return xLoginID
        End Get
        Set(ByVal Value As Integer)
            xLoginID = Value
        End Set
    End Property
    Public Property NickName() As String
        Get
            Return xNickName
        End Get
        Set(ByVal Value As String)
            xNickName = Value
        End Set
    End Property
    Public Property Login() As String
        Get
            Return xLogin
        End Get
        Set(ByVal Value As String)
            xLogin = Value
        End Set
    End Property
    Public Property InGamePlevel() As Integer
        Get
            Return xInGamePlevel
        End Get
        Set(ByVal Value As Integer)
            xInGamePlevel = Value
        End Set
    End Property
End Class
