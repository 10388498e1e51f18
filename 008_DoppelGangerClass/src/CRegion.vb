''' <summary>
''' Represents a scripted region: SetProperty takes each key/value pair read from a script and
''' stores it in the base fields or in the region's group, rectangle list, point text and flag bits,
''' which the properties then expose. GetProperty returns an empty string for any name.
''' </summary>
Public Class CRegion
    Inherits CObjBase

    Event LogEvent(ByVal message As String)

    'Multi-Defnames can be: "ALL","RECALL_IN","RECALL_OUT","GATE","TELEPORT","DAMAGE"
    Enum RegionFlag
        ''' <summary>
        ''' Each member is a single bit so values combine with Or in Flags; no member uses
        ''' &amp;H100.
        ''' </summary>
        REGION_ANTIMAGIC_ALL = &H1
        REGION_ANTIMAGIC_RECALL_IN = &H2
        REGION_ANTIMAGIC_RECALL_OUT = &H4
        REGION_ANTIMAGIC_GATE = &H8
        REGION_ANTIMAGIC_TELEPORT = &H10
        REGION_ANTIMAGIC_DAMAGE = &H20
        REGION_FLAG_SHIP = &H40
        REGION_FLAG_NOBUILDING = &H80
        REGION_FLAG_ANNOUNCE = &H200
        REGION_FLAG_INSTA_LOGOUT = &H400
        REGION_FLAG_UNDERGROUND = &H800
        REGION_FLAG_NODECAY = &H1000
        REGION_FLAG_SAFE = &H2000
        REGION_FLAG_GUARDED = &H4000
        REGION_FLAG_NO_PVP = &H8000
        REGION_FLAG_ARENA = &H10000
    End Enum

    Protected xGroup As String
    Protected xRect As New ArrayList
    Protected xFlags As Integer
    Public IsRoom As Boolean
    Protected xP As String

    Sub New()
    End Sub

    Overrides Function GetProperty(ByVal PropertyName As String, ByVal Line As Integer) As String
        Return ""
    End Function

    Property Group() As String
        Get
            Return xGroup
        End Get
        Set(ByVal Value As String)
            xGroup = Value
        End Set
    End Property

    ReadOnly Property RectCount() As Integer
        Get
            Return xRect.Count
        End Get
    End Property

    ''' <summary>
    ''' ID indexes rectangles in the order the script listed them, starting at 0.
    ''' </summary>
    Property Rect(ByVal ID As Integer) As String
        Get
            Return xRect(ID)
        End Get
        Set(ByVal Value As String)
            xRect(ID) = Value
        End Set
    End Property

    Property Flags() As Integer
        Get
            Return xFlags
        End Get
        Set(ByVal Value As Integer)
            xFlags = Value
        End Set
    End Property

    Property P() As String
        Get
            Return xP
        End Get
        Set(ByVal Value As String)
            xP = Value
        End Set
    End Property

    ''' <summary>
    ''' Keys match after trimming and lowering; a Nothing value becomes an empty string and values
    ''' are trimmed.
    ''' </summary>
    Overloads Overrides Sub SetProperty(ByVal PropertyName As String, ByVal PropertyValue As String, ByVal line As Integer)
        If PropertyValue Is Nothing Then PropertyValue = ""
        PropertyValue = PropertyValue.Trim
        Select Case PropertyName.Trim.ToLower
            Case "baseid" : BaseID = PropertyValue
            Case "defname" : Defname = PropertyValue
            Case "defname2" : Defname2 = PropertyValue
            Case "name" : Me.Name = PropertyValue

            Case "group" : xGroup = PropertyValue
            ' Each rect line appends another rectangle instead of replacing the previous one.
            Case "rect" : xRect.Add(PropertyValue)
            Case "p" : xP = PropertyValue
            ' The flag text is turned into a number by the inherited HexaToNumeric before being
            ' stored.
            Case "flags" : xFlags = Me.HexaToNumeric(PropertyValue)
            ' These keys are accepted but not stored, so they do not reach the unknown-property
            ' log.
            Case "class" 'skip
            Case "resources" 'skip
            Case "events" 'skip
            Case Else
                Call CLog.Log(ScriptFile, line, "unknown property '" & PropertyName & "'")
        End Select
    End Sub
End Class
