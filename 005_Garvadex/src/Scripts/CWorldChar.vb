' Represents a character whose fields are filled through SetProperty, one key/value pair per call.
' Each call stores the value in a field, accepts and discards it, or treats an unrecognised key as
' a skill name. Skill lookup goes through World.Skills, so World must be set before SetProperty
' reaches that branch. GetProperty produces no output.
Option Explicit On
Option Strict On

Namespace Scripts
Partial Public Class CWorldChar
    Inherits CWorldBase

    Public Event LogEvent(ByVal message As String)

    'Personatge
    Public OStr As Short
    Public ODex As Short
    Public OInt As Short
    Public MaxHits As Short
    Public MaxStam As Short
    Public MaxMana As Short
    Public Hits As Short
    Public Mana As Short
    Public Stam As Short
    Public ModStr As Short
    Public ModDex As Short
    Public ModInt As Short
    Public Str As Short
    Public Dex As Short
    Public [Int] As Short
    Public Create As Long
    Public Title As String
    Public Account As String
    Public HomeDist As Integer

    Public NPC As Integer

    'Player
    'Defined
    Public Skills(54) As Integer

    ''' <summary>
    ''' Only WorldType is set; World stays Nothing until assigned, and the skill branch of
    ''' SetProperty needs it.
    ''' </summary>
    Public Sub New(ByVal WType As TWorldType)
        WorldType = WType
    End Sub

    ''' <summary>
    ''' Reads the value stored under the Race tag.
    ''' </summary>
    ReadOnly Property GetRace() As String
        Get
            Return Tag("Race")
        End Get
    End Property

    Public Overrides Sub SetProperty(ByVal propertyName As String, ByVal propertyValue As String, line As Integer)
        ' Values are trimmed and keys are matched trimmed and case-insensitively. BaseID and
        ' defnames are lowercased, while name and title keep their case.
        propertyValue = propertyValue.Trim

        Select Case propertyName.Trim.ToLower
            Case "baseid" : BaseID = propertyValue.ToLower
            Case "defname" : Defname = propertyValue.ToLower
            Case "defname2" : Defname2 = propertyValue.ToLower
            Case "name" : Name = propertyValue
            Case "serial" : Serial = CLng(Common.HexaToNumeric(propertyValue))
            Case "color" : Color = propertyValue
            Case "p" : P = New CP(propertyValue)
            Case "timer" : Timer = Common.HexaToNumeric(propertyValue)

            ' Stat values go through CShort, so text that is not a number or exceeds the Short
            ' range throws out of SetProperty.
            Case "ostr" : OStr = CShort(propertyValue)
            Case "odex" : ODex = CShort(propertyValue)
            Case "oint" : OInt = CShort(propertyValue)

            Case "maxhits" : MaxHits = CShort(propertyValue)
            Case "maxstam" : MaxStam = CShort(propertyValue)
            Case "maxmana" : MaxMana = CShort(propertyValue)

            Case "hits" : Hits = CShort(propertyValue)
            Case "mana" : Mana = CShort(propertyValue)
            Case "stam" : Stam = CShort(propertyValue)

            Case "modstr" : ModStr = CShort(propertyValue)
            Case "moddex" : ModDex = CShort(propertyValue)
            Case "modint" : ModInt = CShort(propertyValue)

            Case "str" : Str = CShort(propertyValue)
            Case "dex" : Dex = CShort(propertyValue)
            Case "int" : [Int] = CShort(propertyValue)

            Case "create" : Create = Common.HexaToNumeric(propertyValue)
            ' Empty cases accept the key without storing it, which keeps it out of the
            ' unknown-property log below.
            Case "events" 'DEix anar-ho traient, o sino em despisto massa!
            Case "title" : Title = propertyValue
            Case "obody" 'Vell, no l'necessito
            Case "body" 'Vell, no l'necessito
            Case "account" : Account = propertyValue
            Case "profile" 'Info del Client, ja sol que ho reconeix
            Case "dir" 'Direcció actual, tb ho reconeix el link...
            Case "skillclass" 'Vell
            Case "oskin" 'Vell
            Case "flags" 'Hi ha un bo
            Case "home" 'A on és la deixa
            Case "food" 'Menjar
            Case "ofood" 'Vell
            Case "modar" 'Modificador d'armadura natural
            Case "deaths"
            Case "ofame"
            Case "okarma"
            Case "action"
            Case "kills"
            Case "level"
            Case "actarg1"
            Case "actarg2"
            Case "actarg3"

            Case "npc" : NPC = CInt(propertyValue)

            Case "homedist" : HomeDist = CInt(propertyValue)
            Case "actpri"
            Case "need"
            Case Else
                ' Skilllock keys, matched on their first nine characters, are dropped; any other
                ' unmatched key is looked up as a skill name.
                If Not Left(propertyName.Trim.ToLower, 9) = "skilllock" Then 'De moment, només
                    Dim sk As CSkill = World.Skills.GetSkill(propertyName)

                    If sk Is Nothing Then
                        ' The log records the object's script file and the line number passed in.
                        CLog.Log(Me.ScriptFile, line, "unknown property '" & propertyName & "' for type " & Me.GetType.ToString)
                    Else
                        ' Skill values are stored as tenths, so 85.3 becomes 853. CSng follows the
                        ' current culture's decimal separator, and the skill's BaseID indexes
                        ' Skills, which holds indices 0 through 54.
                        Dim skillValue As Single = CSng(propertyValue)
                        Skills(CInt(sk.BaseID)) = CInt(skillValue * 10)
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Always returns an empty string, like the base class.
    ''' </summary>
    Public Overrides Function GetProperty(ByVal propertyName As String, ByVal Line As Integer) As String
        Return ""
    End Function

End Class
End Namespace
