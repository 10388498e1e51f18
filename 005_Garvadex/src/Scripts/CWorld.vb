' Holds the world's object lists, script definition lists and a grid of map sectors, and fills the
' object lists from save files. New sizes the grid and keeps the server whose SpherePath LoadSaves
' uses to find the saves. LoadSphereWorld is a separate line parser that appends items to
' WorldItem. UID and GetContItem search the loaded lists by serial and by container.
Option Explicit On
Option Strict On

Imports Garvadex.UltimaOnline

Namespace Scripts
Public Class CWorld
    Public WorldItem As New List(Of Scripts.CWorldItem)
    Public WorldChar As New List(Of Scripts.CWorldChar)

    Public Items As New List(Of Scripts.CItemDef)
    Public Chars As New List(Of Scripts.CChardef)
    Public DefNames As New List(Of Scripts.CDefname)
    Public SkillMenus As New List(Of Scripts.CSkillMenu)
    Public ItemsTemplate As New List(Of Scripts.CItemTemplate)
    Public SkillClass As New List(Of Scripts.CSkillClass)
    Public Skills As New CSkillList
    Public Areas As New List(Of CAreaDef)

    Protected xWeight As Int16
    Protected xHeight As Int16
    Public Server As CServer
    Public Sectors(-1, -1) As CSector

    Private xVersion As String

    Public Event LogEvent(ByVal message As String)

    ''' <summary>
    ''' Each sector spans 8 units per axis and ReDim bounds are inclusive, so a 6144 by 4096 map
    ''' gives a 769 by 513 grid. CShort rounds halves to even, so X = 100 gives 12.
    ''' </summary>
    Public Sub New(ByVal X As Int16, ByVal Y As Int16, ByVal Serv As CServer)
        xHeight = CShort(Y / 8)
        xWeight = CShort(X / 8)
        ReDim Sectors(xWeight, xHeight)

        For i As Integer = 0 To xWeight
            For j As Integer = 0 To xHeight
                Sectors(i, j) = New CSector
            Next
        Next

        Server = Serv

    End Sub

    ''' <summary>
    ''' Both saves pass through one CWorldSave, characters first. The two lists are then replaced by
    ''' its collections, dropping anything they held.
    ''' </summary>
    Public Sub LoadSaves()
        Dim WorldSave As New CWorldSave()
        WorldSave.GetWorldFromSave(Server.SpherePath & "\save\spherechars.scp", Me)
        WorldSave.GetWorldFromSave(Server.SpherePath & "\save\sphereworld.scp", Me)

        'Però la versió... cas obrir-lo i prou!

        WorldItem = WorldSave.CWorldItemArray
        WorldChar = WorldSave.CWorldCharArray
    End Sub

    ''' <summary>
    ''' Setting this changes only the number; Sectors keeps the bounds fixed in New.
    ''' </summary>
    Property Weight() As Int16
        Get
            Return xWeight
        End Get
        Set(ByVal value As Int16)
            xWeight = value
        End Set
    End Property

    Property Height() As Int16
        Get
            Return xHeight
        End Get
        Set(ByVal value As Int16)
            xHeight = value
        End Set
    End Property

    Public Property Version() As String
        Get
            Return xVersion
        End Get
        Set(ByVal value As String)
            xVersion = value
        End Set
    End Property

    Public Sub LoadSphereWorld(ByVal path As String)
        Console.WriteLine("Loading SphereWorld...")

        'worditem -  any non-character object
        '[item (t) (cc) (cs)] - a timertf type object
        '[contitem (t) (cc) (cs)] - a timertf type object that is inside another item
        '[equipitem (t) (cc) (cs)] - a timertf type object that is currently being held, contianed in a character
        '[worldchar] - any character residing at the top level of the uo world. 


        If Not System.IO.File.Exists(path) Then Return

        ' Item being filled; it joins WorldItem only when the next header, [eof] or the end of the
        ' file arrives.
        Dim WorldItems As CWorldItem = Nothing

        ' A missing file returns silently. FreeFile picks an unused file number, which the Finally
        ' block closes even if parsing throws.
        Dim UserFile As Integer = FreeFile()
        FileOpen(UserFile, path, OpenMode.Input)
        Try

        While Not EOF(UserFile)
            Dim ln As String = LineInput(UserFile).Trim
            Dim low As String = ln.ToLower

            If low = "[eof]" Then
                If Not (WorldItems Is Nothing) Then WorldItem.Add(WorldItems) : WorldItems = Nothing
                Exit While
            End If

            Dim firstpart As String = Common.FirstPart(low)

            ' Read only outside an item section, from character 8 of the lowercased line, so
            ' version=0.56b stores 0.56b.
            If firstpart = "version" And WorldItems Is Nothing Then xVersion = low.Substring(8)

            If Left(low, 1) = "[" Then
                ' Every header closes the pending item. [worlditem id] and [wi id] open a new one
                ' with the second token, bracket removed, as BaseID, while character headers open
                ' none, so their keys are skipped.
                Select Case firstpart
                    Case "[worlditem"
                        If Not (WorldItems Is Nothing) Then WorldItem.Add(WorldItems) : WorldItems = Nothing
                        WorldItems = New CWorldItem(CWorldBase.TWorldType.CWorldItem)
                        Dim split() As String = ln.Split(New Char() {" "c})

                        WorldItems.BaseID = split(1).Replace("]", "")

                    Case "[wi"
                        If Not (WorldItems Is Nothing) Then WorldItem.Add(WorldItems) : WorldItems = Nothing
                        WorldItems = New CWorldItem(CWorldBase.TWorldType.CWorldItem)
                        Dim split() As String = ln.Split(New Char() {" "c})

                        WorldItems.BaseID = split(1).Replace("]", "")

                    Case "[wc"
                        If Not (WorldItems Is Nothing) Then WorldItem.Add(WorldItems) : WorldItems = Nothing

                    Case "[worldchar"
                        If Not (WorldItems Is Nothing) Then WorldItem.Add(WorldItems) : WorldItems = Nothing

                End Select
            End If

            ' Serial, attr and cont are read as hex, color and dispid are kept as text, and p is
            ' parsed into a CP; other keys are ignored.
            If Not WorldItems Is Nothing Then
                Dim cv As New Scripts.CNameValue(ln)
                Select Case cv.Name.ToLower
                    Case "serial" : WorldItems.Serial = Common.HexaToNumeric(cv.Value)
                    Case "attr" : WorldItems.Attr = Common.HexaToNumeric(cv.Value)

                    Case "cont" : WorldItems.Cont = Common.HexaToNumeric(cv.Value)
                    Case "color" : WorldItems.Color = cv.Value

                    Case "dispid" : WorldItems.DispID = cv.Value
                    Case "p" : WorldItems.P = New CP(cv.Value)
                End Select
            End If
        End While

        ' Flushes the last item when no [eof] line ends the file.
        If Not (WorldItems Is Nothing) Then WorldItem.Add(WorldItems) : WorldItems = Nothing
        Finally
        FileClose(UserFile)
        End Try

    End Sub

    ''' <summary>
    ''' Items are scanned before characters and the first serial match wins, so an item shadows a
    ''' character sharing its serial; Nothing means no match.
    ''' </summary>
    Function UID(ByVal dUID As Long) As CObjBase
        For Each uobj As Scripts.CWorldBase In WorldItem
            If uobj.Serial = dUID Then Return uobj
        Next

        For Each uobj As Scripts.CWorldBase In WorldChar
            If uobj.Serial = dUID Then Return uobj
        Next

        Return Nothing
    End Function

    Function GetContItem(ByVal ContUID As Integer) As CObjBase()
        ' Bound -1 gives an empty array, so no match returns zero elements, not Nothing.
        Dim RetORS(-1) As CObjBase

        For Each Item As CWorldItem In WorldItem

            If Item.Cont = ContUID Then
                ' Only WorldItem is searched; each match grows the array by one, copying it.
                ReDim Preserve RetORS(UBound(RetORS) + 1)
                RetORS(UBound(RetORS)) = Item
            End If

        Next

        Return RetORS
    End Function

End Class
End Namespace
