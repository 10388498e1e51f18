' Holds one account's settings as read from a script file, with SetProperty routing each key and
' value into a typed property. Keys and values are trimmed and keys are matched without regard to
' case. Recognized keys convert their text (hex privilege flags, dates, booleans, named or numeric
' privilege levels), and unknown keys are logged through CLog with the script file and line.
' AccountPriv names the bit flags combined in Priv, and Status reduces the Block, Jail and Guest
' flags to one label. Level and Plevel read and write the same field.
Namespace Scripts
Public Class CAccount
    Inherits CObjBase
    ''' <summary>
    ''' Each value is a single bit, so flags combine with Or and are tested with And. For example,
    ''' &amp;H802 is GmAct Or Jailed. Bits &amp;H10 and &amp;H400 have no name here.
    ''' </summary>
    Enum AccountPriv As Integer
        ServerAccount = &H1
        GmAct = &H2
        [ListenPage] = &H4
        [Hearall] = &H8
        Allmove = &H20
        ShowDetail = &H40
        DebugMode = &H80
        EmailValid = &H100
        ShowGmPriv = &H200
        Jailed = &H800
        T2A = &H1000
        Blocked = &H2000
        AllShow = &H4000
        TempAccount = &H8000
    End Enum

    ''' <summary>
    ''' Consecutive codes from 0 to 133, one per three-letter code. They are stored in xLang through
    ''' the private Lang property.
    ''' </summary>
    Enum LangDef As Integer
        ZRO = 0
        ARA = 1
        ARI = 2
        ARE = 3
        ARL = 4
        ARG = 5
        ARM = 6
        ART = 7
        ARO = 8
        ARY = 9
        ARS = 10
        ARJ = 11
        ARB = 12
        ARK = 13
        ARU = 14
        ARH = 15
        ARQ = 16
        BGR = 17
        CAT = 18
        CHT = 19
        CHS = 20
        ZHH = 21
        ZHI = 22
        ZHM = 23
        CSY = 24
        DAN = 25
        DEU = 26
        DES = 27
        DEA = 28
        DEL = 29
        DEC = 30
        ELL = 31
        ENU = 32
        ENG = 33
        ENA = 34
        ENC = 35
        ENZ = 36
        ENI = 37
        ENS = 38
        ENJ = 39
        ENB = 40
        ENL = 41
        ENT = 42
        ENW = 43
        ENP = 44
        ESP = 45
        ESM = 46
        ESN = 47
        ESG = 48
        ESC = 49
        ESA = 50
        ESD = 51
        ESV = 52
        ESO = 53
        ESR = 54
        ESS = 55
        ESF = 56
        ESL = 57
        ESY = 58
        ESZ = 59
        ESB = 60
        ESE = 61
        ESH = 62
        ESI = 63
        ESU = 64
        FIN = 65
        FRA = 66
        FRB = 67
        FRC = 68
        FRS = 69
        FRL = 70
        FRM = 71
        HEB = 72
        HUN = 73
        ISL = 74
        ITA = 75
        ITS = 76
        JPN = 77
        KOR = 78
        NLD = 79
        NLB = 80
        NOR = 81
        NON = 82
        PLK = 83
        PTB = 84
        PTG = 85
        ROM = 86
        RUS = 87
        HRV = 88
        SRL = 89
        SRB = 90
        SKY = 91
        SQI = 92
        SVE = 93
        SVF = 94
        THA = 95
        TRK = 96
        URP = 97
        IND = 98
        UKR = 99
        BEL = 100
        SLV = 101
        ETI = 102
        LVI = 103
        LTH = 104
        LTC = 105
        FAR = 106
        VIT = 107
        HYE = 108
        AZE = 109
        EUQ = 110
        MKI = 111
        AFK = 112
        KAT = 113
        FOS = 114
        HIN = 115
        MSL = 116
        MSB = 117
        KAZ = 118
        SWK = 119
        UZB = 120
        TAT = 121
        BEN = 122
        PAN = 123
        GUJ = 124
        ORI = 125
        TAM = 126
        TEL = 127
        KAN = 128
        MAL = 129
        ASM = 130
        MAR = 131
        SAN = 132
        KOK = 133
    End Enum
    Private xAccount As String
    Private xBlock As Boolean
    Private xChatname As String
    Private xComment As String
    Private xEmail As String
    Private xEmailFail As Short
    Private xEmailMsg As String
    Private xEmailQ As Short
    Private xFirstConnectDate As Date
    Private xFirstIP As String
    Private xLastCharUID As String
    Private xLastConnectedDate As Date
    Private xGuest As Boolean
    Private xJail As Boolean
    Private xLang As LangDef
    Private xLastConnectIP As String
    Private xNewPassword As String
    Private xPassword As String
    ''' <summary>
    ''' Starts at 1. Both Level and Plevel read and write this field.
    ''' </summary>
    Private xPlevel As Byte = 1
    Private xPriv As Integer
    Private xT2A As Boolean
    Private xTotalConnectTime As Integer

    Public Property Account() As String
        Get
            Return xAccount
        End Get
        Set(ByVal value As String)
            xAccount = value
        End Set
    End Property
    Public Property Block() As Boolean
        Get
            Return xBlock
        End Get
        Set(ByVal value As Boolean)
            xBlock = value
        End Set
    End Property
    Public Property Chatname() As String
        Get
            Return xChatname
        End Get
        Set(ByVal value As String)
            xChatname = value
        End Set
    End Property
    Public Property Comment() As String
        Get
            Return xComment
        End Get
        Set(ByVal value As String)
            xComment = value
        End Set
    End Property
    Public Property Email() As String
        Get
            Return xEmail
        End Get
        Set(ByVal value As String)
            xEmail = value
        End Set
    End Property
    Public Property EmailFail() As Short
        Get
            Return xEmailFail
        End Get
        Set(ByVal value As Short)
            xEmailFail = value
        End Set
    End Property
    Public ReadOnly Property EmailLink() As String
        Get
            ' In VB, comparing a string to Nothing with = is also True for "", so both an unset
            ' and an empty email give "".
            If xEmail = Nothing Then
                Return ""
            End If

            ' Returns only the opening mailto anchor tag. The caller adds the link text and the
            ' closing tag.
            Return "<a href=""mailto:" & xEmail & """>"

        End Get
    End Property
    Public Property EmailMsg() As String
        Get
            Return xEmailMsg
        End Get
        Set(ByVal value As String)
            xEmailMsg = value
        End Set
    End Property
    Public Property EmailQ() As Short
        Get
            Return xEmailQ
        End Get
        Set(ByVal value As Short)
            xEmailQ = value
        End Set
    End Property
    Public Property FirstConnectDate() As Date
        Get
            ' The date is rebuilt from its parts as year/month/day hour:minute:second text and
            ' parsed with CDate, so fractions of a second are dropped.
            Return CDate(xFirstConnectDate.Year & "/" & xFirstConnectDate.Month & "/" & xFirstConnectDate.Day & " " & xFirstConnectDate.Hour & ":" & xFirstConnectDate.Minute & ":" & xFirstConnectDate.Second)
        End Get
        Set(ByVal value As Date)
            xFirstConnectDate = value
        End Set
    End Property
    Public Property FirstIP() As String
        Get
            Return xFirstIP
        End Get
        Set(ByVal value As String)
            xFirstIP = value
        End Set
    End Property
    Public Property LastCharUID() As String
        Get
            Return xLastCharUID
        End Get
        Set(ByVal value As String)
            xLastCharUID = value
        End Set
    End Property
    Public Property LastConnectedDate() As Date
        Get
            ' Rebuilt the same way as FirstConnectDate, so fractions of a second are dropped here
            ' too.
            Return CDate(xLastConnectedDate.Year & "/" & xLastConnectedDate.Month & "/" & xLastConnectedDate.Day & " " & xLastConnectedDate.Hour & ":" & xLastConnectedDate.Minute & ":" & xLastConnectedDate.Second)
        End Get
        Set(ByVal value As Date)
            xLastConnectedDate = value
        End Set
    End Property
    Public Property LastConnectedTime() As Integer
        Get

        End Get
        Set(ByVal value As Integer)

        End Set
    End Property
    Public Property Guest() As Boolean
        Get
            Return xGuest
        End Get
        Set(ByVal value As Boolean)
            xGuest = value
        End Set
    End Property
    Public Property Jail() As Boolean
        Get
            Return xJail
        End Get
        Set(ByVal value As Boolean)
            xJail = value
        End Set
    End Property
    Private Property Lang() As LangDef
        Get
            Return xLang
        End Get
        Set(ByVal value As LangDef)
            xLang = value
        End Set
    End Property
    Public Property LastConnectIP() As String
        Get
            Return xLastConnectIP
        End Get
        Set(ByVal value As String)
            xLastConnectIP = value
        End Set
    End Property
    ''' <summary>
    ''' Same field as Plevel, so setting either one changes both.
    ''' </summary>
    Public Property Level() As Byte
        Get
            Return xPlevel
        End Get
        Set(ByVal value As Byte)
            xPlevel = value
        End Set
    End Property
    Public Property NewPassword() As String
        Get
            Return xNewPassword
        End Get
        Set(ByVal value As String)
            xNewPassword = value
        End Set
    End Property
    Public Property Password() As String
        Get
            Return xPassword
        End Get
        Set(ByVal value As String)
            xPassword = value
        End Set
    End Property
    Public Property Plevel() As Byte
        Get
            Return xPlevel
        End Get
        Set(ByVal value As Byte)
            xPlevel = value
        End Set
    End Property
    Public Property Priv() As AccountPriv
        Get


            ' xPriv is an Integer returned as AccountPriv through implicit conversion. Set bits
            ' that have no enum name are kept.
            Return xPriv
        End Get
        Set(ByVal value As AccountPriv)
            xPriv = value
        End Set
    End Property
    Public ReadOnly Property Status() As String
        Get
            ' Checks run in order: Block beats Jail, and Jail beats Guest. For example, an account
            ' that is both blocked and jailed gives "Banned". With none of the three set, the
            ' result is "Normal".
            If xBlock Then
                Return "Banned"
            End If
            If xJail Then
                Return "Jailed"
            End If
            If xGuest Then
                Return "Guest"
            End If
            Return "Normal"
        End Get
    End Property
    Public Property T2A() As Boolean
        Get
            Return xT2A
        End Get
        Set(ByVal value As Boolean)
            xT2A = value
        End Set
    End Property
    Public Property TotalConnectTime() As Integer
        Get
            Return xTotalConnectTime
        End Get
        Set(ByVal value As Integer)
            xTotalConnectTime = value
        End Set
    End Property

    ''' <summary>
    ''' Both the key and the value are trimmed before matching, so " Plevel = gm " is handled like
    ''' "plevel=gm". line is used only in the unknown-property log message.
    ''' </summary>
    Public Overrides Sub SetProperty(ByVal propertyName As String, ByVal propertyValue As String, ByVal line As Integer)
        Dim temp As String

        propertyName = propertyName.Trim
        propertyValue = propertyValue.Trim
        Select Case propertyName.ToLower
            Case "priv"
                Priv = Common.HexaToNumeric(propertyValue)
            Case "password"
                Password = propertyValue
            Case "totalconnecttime"
                ' CInt throws on non-numeric text. Decimal text is rounded, e.g. "12.6" becomes
                ' 13.
                TotalConnectTime = CInt(propertyValue)
            Case "lastconnecttime"
                LastConnectedTime = CInt(propertyValue)
            Case "lastcharuid"
                LastCharUID = propertyValue
            Case "firstconnectdate"
                ' Date.Parse uses the current culture's formats and throws FormatException on text
                ' it cannot read.
                FirstConnectDate = Date.Parse(propertyValue)
            Case "firstip"
                FirstIP = propertyValue
            Case "lastconnectdate"
                LastConnectedDate = Date.Parse(propertyValue)
            Case "lastip"
                LastConnectIP = propertyValue
            Case "lang"
            Case "block"
                ' CBool accepts "True" or "False" in any case and numeric text, where "0" is False
                ' and any other number is True. Other text throws.
                Block = CBool(propertyValue)
            Case "jail"
                Jail = CBool(propertyValue)
            Case "plevel"
                ' The lowercased copy lets "Admin" or "GM" match. Names map as counsel 2, seer 3,
                ' gm 4, dev 5, admin 6, owner 7. Anything else is converted with CByte, e.g. "1"
                ' gives 1; a number outside 0..255 or non-numeric text throws.
                temp = propertyValue.ToLower
                If temp = "owner" Then
                    Plevel = 7
                ElseIf temp = "admin" Then
                    Plevel = 6
                ElseIf temp = "counsel" Then
                    Plevel = 2
                ElseIf temp = "seer" Then
                    Plevel = 3
                ElseIf temp = "gm" Then
                    Plevel = 4
                ElseIf temp = "dev" Then
                    Plevel = 5
                Else
                    Plevel = CByte(propertyValue)
                End If
            Case "chatname"
                Chatname = propertyValue
            Case "charuid"
                'Not supported
            Case Else
                ' Unknown keys are logged with the base object's ScriptFile, the line and the
                ' runtime type name. The value is dropped and no exception is raised.
                CLog.Log(ScriptFile, line, "unknown property '" & propertyName & "' for type " & Me.GetType.ToString)
        End Select
    End Sub

End Class
End Namespace
