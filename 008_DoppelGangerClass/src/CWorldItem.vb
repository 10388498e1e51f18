''' <summary>
''' Holds one item record, filled one key/value pair at a time through SetProperty after the key is
''' trimmed and lowercased. Serial, link, cont, attr, quality, amount and timer are parsed as
''' hexadecimal, and p and morep become CP positions. Each "pin" line adds a CP to Pins, which
''' starts empty and grows by one, so three pin lines fill Pins(0) to Pins(2). Several recognised
''' keys are ignored. Any other key is logged with ScriptFile and the line number, unless it begins
''' with "body". GetProperty always returns an empty string.
''' </summary>
Public Class CWorldItem
    Inherits CWorldBase

    Public Event LogEvent(ByVal message As String)

    Public Attr As Long

    Public DispID As String
    Public Cont As Long
    Public Link As Long

    Public [Type] As String

    Public Layer As String

    Public More1 As String
    Public More2 As String
    Public MoreP As CP

    Public Pins() As CP = {}
    Public Amount As Integer = 0
    Public Quality As Integer

    Public RegionFlag As Integer

    Public Sub New(ByVal WType As TWorldType)
        MyBase.New()
        WorldType = WType
    End Sub

    Overrides Sub SetProperty(ByVal propertyName As String, ByVal propertyValue As String, ByVal line As Integer)
        propertyValue = propertyValue.Trim

        Select Case propertyName.Trim.ToLower
            Case "baseid" : BaseID = propertyValue.ToLower
            Case "name" : Name = propertyValue
            Case "serial" : Serial = HexaToNumeric(propertyValue)
            Case "dispid" : DispID = propertyValue

            Case "type" : [Type] = propertyValue
            Case "layer" : Layer = propertyValue

            Case "link" : Link = HexaToNumeric(propertyValue)
            Case "cont" : Cont = HexaToNumeric(propertyValue)

            Case "color" : Color = propertyValue
            Case "p"
                P = New CP(propertyValue)

            Case "attr" : Attr = HexaToNumeric(propertyValue)
            Case "more1" : More1 = propertyValue
            Case "more2" : More2 = propertyValue
            Case "morep" : MoreP = New CP(propertyValue)

            Case "quality" : Quality = HexaToNumeric(propertyValue)

            Case "author" ' nothing
            Case "amount" : Amount = HexaToNumeric(propertyValue)
            Case "timer" : Timer = HexaToNumeric(propertyValue)

                ' spell 
            Case "pin"
                ReDim Preserve Pins(UBound(Pins) + 1)
                Pins(UBound(Pins)) = New CP(propertyValue)

            Case "region.flags" ' nothing
            Case "align" ' nothing


            Case "charter0" ' nothing
            Case "charter1" ' nothing
            Case "charter2" ' nothing
            Case "charter3" ' nothing
            Case "charter4" ' nothing
            Case "charter5" ' nothing
            Case "member" ' nothing
            Case "abbrev" ' nothing

            Case Else
                If Not (Left(propertyName.Trim.ToLower, 4) = "body") Then
                    CLog.Log(ScriptFile, line, "unknown property '" & propertyName & "'")
                End If
        End Select
    End Sub

    Public Overrides Function GetProperty(ByVal propertyName As String, ByVal Line As Integer) As String
        GetProperty = ""
    End Function

End Class
