''' <summary>
''' CWorldItem holds the values of one item section from a text world save, with Color, DispID and P
''' kept as raw text. CWorld builds a grid of CSector objects of about one-eighth the map size, and
''' LoadSphereWorld reads the save line by line. Field lines fill the pending actWorldItem, which is
''' added to WorldItem only when the next item header or an [eof] line arrives. Any runtime error
''' logs its description and closes the file, keeping the items gathered so far.
''' </summary>
Public Class CWorldItem

    Public BaseID As String
    Public Serial As Long
    Public P As String
    Public Attr As Long
    Public Color As String
    Public DispID As String
    Public Cont As Long

    Sub New()

    End Sub
End Class

Partial Public Class CWorld
    Inherits CScriptObj

    Public WorldItem As New ArrayList
    Public WorldChar As New ArrayList

    Protected xWeight As Short
    Public Property Weight() As Short
        Get
            Return xWeight
        End Get
        Set(ByVal Value As Short)
            xWeight = Value
        End Set
    End Property

    Protected xHeight As Short
    Public Property Height() As Short
        Get
            Return xHeight
        End Get
        Set(ByVal Value As Short)
            xHeight = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts empty; the constructor replaces it with the real grid.
    ''' </summary>
    Public Sectors(,) As CSector = New CSector(-1, -1) {}

    Public Sub New(ByVal X As Short, ByVal Y As Short)
        ' Y / 8 is floating division rounded to Short by banker's rounding, and ReDim bounds are
        ' inclusive. For example, X 6144 gives 768 and 769 columns, while Y 12 gives 1.5, which
        ' rounds to 2.
        xHeight = Y / 8
        xWeight = X / 8
        ReDim Sectors(xWeight, xHeight)

        For sectorX As Integer = 0 To xWeight
            For sectorY As Integer = 0 To xHeight
                Sectors(sectorX, sectorY) = New CSector
            Next
        Next
    End Sub

    Private xVersion As String
    Public Property Version() As String
        Get
            Return xVersion
        End Get
        Set(ByVal Value As String)
            xVersion = Value
        End Set
    End Property

    ''' <summary>
    ''' A field, not a local: an item still pending when the file ends without [eof] is never added,
    ''' and it would be added at the first header of a later call.
    ''' </summary>
    Dim actWorldItem As CWorldItem = Nothing
    Public Sub LoadSphereWorld(ByVal path As String)
        On Error GoTo ErrHdl

        sConsole.PassLine()
        sConsole.Log("Loading SphereWorld")

        If System.IO.File.Exists(path) = False Then
            sConsole.DEBUG_ERR("SphereWorld innexistant")
            Exit Sub
        End If

        Dim FileHandle As Integer = FreeFile()
        FileOpen(FileHandle, path, OpenMode.Input)
        Do While EOF(FileHandle) = False
            Dim Line As String = LineInput(FileHandle).Trim
            Dim tLine As String = Line.ToLower
            If FirstPartIs(tLine, "version") Then
                ' Substring(8) drops "version" and one separator, so "version=55" gives "55".
                xVersion = tLine.Substring(8)
                sConsole.Log("Version is " & xVersion)
            ElseIf FirstPartIs(tLine, "[worlditem ") Or FirstPartIs(tLine, "[wi ") Then
                If actWorldItem IsNot Nothing Then
                    WorldItem.Add(actWorldItem)
                    actWorldItem = Nothing
                End If

                actWorldItem = New CWorldItem()
                Dim arrPos() As String = Line.Split(" ")
                ' BaseID is the second space-separated token of the original-case line without
                ' "]"; "[WORLDITEM i_gold]" gives "i_gold".
                actWorldItem.BaseID = arrPos(1).Replace("]", "")
            ElseIf FirstPartIs(tLine, "serial") And Not (actWorldItem Is Nothing) Then
                ' Only the text between the first and second "=" is kept; a line with no "="
                ' raises an index error that jumps to ErrHdl.
                Dim arrSerial() As String = Line.Split("=")
                actWorldItem.Serial = HexaToNumeric(arrSerial(1))
            ElseIf FirstPartIs(tLine, "attr") And Not (actWorldItem Is Nothing) Then
                Dim arrColor() As String = Line.Split("=")
                actWorldItem.Attr = HexaToNumeric(arrColor(1))
            ElseIf FirstPartIs(tLine, "cont") And Not (actWorldItem Is Nothing) Then
                Dim arrColor() As String = Line.Split("=")
                actWorldItem.Cont = HexaToNumeric(arrColor(1))
            ElseIf FirstPartIs(tLine, "color") And Not (actWorldItem Is Nothing) Then
                Dim arrColor() As String = Line.Split("=")
                actWorldItem.Color = arrColor(1)
            ElseIf FirstPartIs(tLine, "dispid") And Not (actWorldItem Is Nothing) Then
                Dim arrDispID() As String = Line.Split("=")
                actWorldItem.DispID = arrDispID(1)
            ElseIf FirstPartIs(tLine, "p") And Not (actWorldItem Is Nothing) Then
                Dim arrP() As String = Line.Split("=")
                actWorldItem.P = arrP(1)
            ElseIf tLine = "[eof]" Then
                If actWorldItem IsNot Nothing Then
                    WorldItem.Add(actWorldItem)
                    actWorldItem = Nothing
                End If
            End If
        Loop
        FileClose(FileHandle)

        Exit Sub

ErrHdl:
        sConsole.DEBUG_ERR(Err.Description)
        If FileHandle <> 0 Then FileClose(FileHandle)
    End Sub
End Class
