''' <summary>
''' Holds one skill definition read from script lines. SetProperty receives each key/value pair,
''' stores identifiers lower-cased and display text as given, and logs any key it does not recognise
''' against the script file and line. GetProperty returns an empty string for every name, so callers
''' read values through the public fields and the Delay property instead.
''' </summary>
Public Class CSkill
    Inherits CObjBase

    Public Key As String
    Public Title As String

    Private xDELAY As String
    Private xEFFECT As String
    Private xADVRATE As String
    Private xVALUES As String
    Private xBONUSSTATS As String
    Private xBONUSSTR As String
    Private xBONUSDEX As String
    Private xBONUSINT As String
    Private xSTATSTR As String
    Private xSTATINT As String
    Private xSTATDEX As String
    Private xPROMPTMSG As String

    Public Property Delay() As String

        Get
            Return xDELAY
        End Get

        Set(ByVal Value As String)
            xDELAY = Value
        End Set

    End Property

    Public Overrides Function GetProperty(ByVal propertyName As String, ByVal Line As Integer) As String

        Return ""

    End Function

    Public Overrides Sub SetProperty(ByVal propertyName As String, ByVal propertyValue As String, ByVal line As Integer)

        ' Only the value is trimmed here; the name is trimmed and lower-cased inside the Select,
        ' so a key written as " Delay " still matches "delay".
        propertyValue = propertyValue.Trim

        Select Case propertyName.Trim.ToLower
            Case "baseid"
                BaseID = propertyValue.ToLower
            Case "defname"
                Defname = propertyValue.ToLower
            Case "defname2"
                Defname2 = propertyValue.ToLower
            Case "name"
                Name = propertyValue
            Case "key"
                Key = propertyValue
            Case "title"
                Title = propertyValue
            Case "delay"
                Delay = propertyValue
            ' These keys are accepted and discarded. Listing them keeps them out of the
            ' unknown-property log without storing anything.
            Case "effect"
            Case "advrate"
            Case "values"
            Case "bonusstats"
            Case "bonusstr"
            Case "bonusdex"
            Case "bonusint"
            Case "statstr"
            Case "statint"
            Case "statdex"
            Case "promptmsg"
            Case Else
                CLog.Log(ScriptFile, line, "unknown property '" & propertyName & "'")
        End Select

    End Sub

End Class
