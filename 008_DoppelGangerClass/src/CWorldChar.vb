''' <summary>
''' Holds one character record, filled one key/value pair at a time through SetProperty. Keys are
''' trimmed and lowercased, and values are trimmed before use. Serial, timer and create are parsed
''' as hexadecimal, and the stat fields take the string through implicit conversion, so non-numeric
''' text throws. Many recognised keys are accepted but discarded. Any other key not starting with
''' "skilllock" is looked up by name in World.Skills, so World must be set first. A match stores the
''' value times ten at Skills indexed by that skill's BaseID, so "50.5" becomes 505; a key with no
''' match is logged with ScriptFile and the line number.
''' </summary>
Public Class CWorldChar
    Inherits CWorldBase

    Public Event LogEvent(ByVal message As String)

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
    Public Int As Short

    Public Create As Long
    Public Title As String
    Public Account As String
    Public HomeDist As Integer
    Public NPC As Integer

    Public Skills(54) As Integer
    Public Sub New(ByVal WType As TWorldType)
        MyBase.New()
        WorldType = WType
    End Sub
    ReadOnly Property GetRace() As String
        Get
            GetRace = Tag("Race")
        End Get
    End Property


    Overrides Sub SetProperty(ByVal propertyName As String, ByVal propertyValue As String, ByVal line As Integer)
        propertyValue = propertyValue.Trim

        Select Case propertyName.Trim.ToLower
            Case "baseid" : BaseID = propertyValue.ToLower
            Case "defname" : Defname = propertyValue.ToLower
            Case "defname2" : Defname2 = propertyValue.ToLower
            Case "name" : Name = propertyValue
            Case "serial" : Serial = HexaToNumeric(propertyValue)

            Case "color" : Color = propertyValue
            Case "p" : P = New CP(propertyValue)

            Case "timer" : Timer = HexaToNumeric(propertyValue)

                ' others war stuff 
            Case "ostr" : OStr = propertyValue
            Case "odex" : ODex = propertyValue
            Case "oint" : OInt = propertyValue
            Case "maxhits" : MaxHits = propertyValue
            Case "maxstam" : MaxStam = propertyValue
            Case "maxmana" : MaxMana = propertyValue

            Case "hits" : Hits = propertyValue
            Case "mana" : Mana = propertyValue
            Case "stam" : Stam = propertyValue

                ' mod
            Case "modstr" : ModStr = propertyValue
            Case "moddex" : ModDex = propertyValue
            Case "modint" : ModInt = propertyValue

            Case "str" : Str = propertyValue
            Case "dex" : Dex = propertyValue
            Case "int" : Int = propertyValue

            Case "create" : Create = HexaToNumeric(propertyValue)

            Case "events" ' nothing

            Case "title" : Title = propertyValue

            Case "obody" ' nothing
            Case "body" ' nothing

            Case "account" : Account = propertyValue
            Case "profile" ' nothing
            Case "dir" ' nothing
            Case "skillclass" ' nothing
            Case "oskin" ' nothing
            Case "flags" ' nothing
            Case "home" ' nothing
            Case "food" ' nothing
            Case "ofood" ' nothing


            Case "modar" ' nothing
            Case "deaths" ' nothing
            Case "ofame" ' nothing
            Case "okarma" ' nothing

            Case "action" ' nothing
            Case "kills" ' nothing
            Case "level" ' nothing
            Case "actarg1" ' nothing
            Case "actarg2" ' nothing
            Case "actarg3" ' nothing

            Case "npc" : NPC = propertyValue
            Case "homedist" : HomeDist = propertyValue
            Case "actpri" ' nothing
            Case "need" ' nothing

            Case Else
                If Not (Left(propertyName.Trim.ToLower, 9) = "skilllock") Then

                    Dim MySkill As CSkill = World.Skills.GetSkill(propertyName)

                    If MySkill Is Nothing Then
                        CLog.Log(ScriptFile, line, "unknown property '" & propertyName & "'")
                        Exit Sub
                    End If
                    Dim val As Single = propertyValue
                    Skills(MySkill.BaseID) = val * 10
                End If
        End Select


    End Sub

    Public Overrides Function GetProperty(ByVal propertyName As String, ByVal Line As Integer) As String
        GetProperty = ""
    End Function

End Class
