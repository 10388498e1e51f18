' Holds the loaded game world: item and character lists, definition lists, the skill list and a
' grid of sectors sized from the map dimensions. The constructor builds the sector grid. LoadSaves
' fills WorldItem and WorldChar through CWorldSave, while LoadSphereWorld parses a save text file
' line by line and adds the items it finds to WorldItem. UID and GetContItem then scan those lists
' linearly, by serial and by container serial.
Imports System.IO

Public Class CWorld
    Inherits CScriptObj

    Public WorldItem As New ArrayList
    Public WorldChar As New ArrayList

    Public Items As New ArrayList
    Public Chars As New ArrayList

    Public DefNames As New ArrayList
    Public SkillMenus As New ArrayList
    Public ItemsTemplate As New ArrayList
    Public SkillClass() As CSkillClass = {}
    Public Skills As New CSkillList
    Public Areas As New ArrayList
    Public Rooms As New ArrayList

    Protected xWeight As Short
    Protected xHeight As Short
    'world
    Public Server As CServer

    ''' <summary>
    ''' Each axis is divided by 8 and the result converted to Short with rounding, so X = 6144 gives
    ''' 768. ReDim upper bounds are inclusive, so that axis gets 769 sectors (0 to 768), and each
    ''' one is filled with a new CSector.
    ''' </summary>
    Sub New(ByVal X As Short, ByVal Y As Short, ByVal Serv As CServer)
        MyBase.New()

        xHeight = Y / 8
        xWeight = X / 8

        ' This ReDim replaces the empty array that the Sectors field initializer sets, because
        ' field initializers run before this constructor body.
        ReDim Sectors(xWeight, xHeight)

        For SectorX As Integer = 0 To xWeight
            For SectorY As Integer = 0 To xHeight
                Sectors(SectorX, SectorY) = New CSector
            Next
        Next
        Server = Serv
    End Sub

    ''' <summary>
    ''' Server must already be set, because both paths are built from Server.SpherePath. The chars
    ''' file is read before the world file into the same loader. Both lists are then replaced by the
    ''' loader's arrays, which drops anything added to them earlier.
    ''' </summary>
    Sub LoadSaves()
        Dim WorldLoader As New CWorldSave
        WorldLoader.GetWorldFromSave(Server.SpherePath & "\save\spherechars.scp", Me)
        WorldLoader.GetWorldFromSave(Server.SpherePath & "\save\sphereworld.scp", Me)
        WorldItem = WorldLoader.CWorldItemArray
        WorldChar = WorldLoader.CWorldCharArray
    End Sub

    ''' <summary>
    ''' Weight and Height hold sector counts, not map units, because the constructor stores the map
    ''' size divided by 8.
    ''' </summary>
    Property Weight() As Short
        Get
            Weight = xWeight
        End Get
        Set(ByVal Value As Short)
            xWeight = Value
        End Set
    End Property

    Property Height() As Short
        Get
            Height = xHeight
        End Get
        Set(ByVal Value As Short)
            xHeight = Value
        End Set
    End Property

    '-----------------------------start sector array---------------------

    Public Sectors(,) As CSector = New CSector(-1, -1) {}

    '-----------------------------start world reading--------------
    Private xVersion As String

    Public Property Version() As String
        Get
            Version = xVersion
        End Get
        Set(ByVal Value As String)
            xVersion = Value
        End Set
    End Property

    Public Event LogEvent(ByVal message As String)

    ''' <summary>
    ''' Returns without any message beyond the console line if the file does not exist. The Finally
    ''' block closes the file handle even if parsing throws.
    ''' </summary>
    Sub LoadSphereWorld(ByVal path As String)

        Console.WriteLine("Loading SphereWorld...")

        If Not System.IO.File.Exists(path) Then
            Exit Sub
        End If

        Dim xOBJ As CWorldItem = Nothing
        Dim FileNum As Integer
        Dim Line As String
        Dim Linetest As String
        Dim Part() As String
        Dim F As String
        Dim PropFull As CScriptObj.CNameValue
        Dim Section As String

        FileNum = FreeFile()
        FileOpen(FileNum, path, OpenMode.Input)
        Try


        While Not EOF(FileNum)

            Line = LineInput(FileNum)
            Line = Line.Trim
            ' Keywords are matched against the lowercased copy, while Part is split from the
            ' original-case line, so a BaseID keeps its case.
            Linetest = Line.ToLower

            If Linetest = "[eof]" Then
                If Not (xOBJ Is Nothing) Then
                    WorldItem.Add(xOBJ)
                    xOBJ = Nothing
                End If
                Exit While
            End If

            Part = Line.Split(" ")
            F = FirstPart(Linetest)

            '[eof] || [TOWNSTONE ...]
            If (F = "version") And (xOBJ Is Nothing) Then
                xVersion = Linetest.Substring(8)
            End If
            ' Each recognised header first adds the pending item to WorldItem. "[worlditem" and
            ' "[wi" then start a new item whose BaseID is the second space-separated token with
            ' "]" removed, so "[WI Abc]" gives "Abc". A header with no second token throws. "[wc"
            ' and "[worldchar" leave xOBJ as Nothing, so the lines in that section are skipped.
            If Left(Linetest, 1) = "[" Then
                Section = F
                Select Case Section
                    Case "[worlditem"
                        If Not IsNothing(xOBJ) Then
                            WorldItem.Add(xOBJ)
                            xOBJ = Nothing
                        End If
                        xOBJ = New CWorldItem(CWorldBase.TWorldType.CWorldItem)
                        xOBJ.BaseID = Part(1).Replace("]", "")

                    Case "[wi"
                        If Not IsNothing(xOBJ) Then
                            WorldItem.Add(xOBJ)
                            xOBJ = Nothing
                        End If
                        xOBJ = New CWorldItem(CWorldBase.TWorldType.CWorldItem)
                        xOBJ.BaseID = Part(1).Replace("]", "")
                    Case "[wc"
                        If Not IsNothing(xOBJ) Then
                            WorldItem.Add(xOBJ)
                            xOBJ = Nothing
                        End If
                    Case "[worldchar"
                        If Not (xOBJ Is Nothing) Then
                            WorldItem.Add(xOBJ)
                            xOBJ = Nothing
                        End If
                End Select
            End If

            ' Every line read while an item is pending, including its own header, is parsed as a
            ' name/value pair. Serial, attr and cont are hexadecimal, and any other names are
            ' ignored.
            If Not (xOBJ Is Nothing) Then
                PropFull = New CScriptObj.CNameValue(Line)
                Select Case PropFull.Name.ToLower
                    Case "serial" : xOBJ.Serial = HexaToNumeric(PropFull.Value)
                    Case "attr"
                        xOBJ.Attr = HexaToNumeric(PropFull.Value)
                    Case "cont" : xOBJ.Cont = HexaToNumeric(PropFull.Value)
                    Case "color" : xOBJ.Color = PropFull.Value
                    Case "dispid" : xOBJ.DispID = PropFull.Value
                    Case "p"
                        xOBJ.P = New CP(PropFull.Value)
                End Select
            End If
        End While

        Finally
        Dim Files(0) As Integer
        Files(0) = FileNum
        FileClose(Files)
        End Try

    End Sub

    ''' <summary>
    ''' Items are searched before characters, and the first serial match is returned, so a serial
    ''' found in both lists resolves to the item. Returns Nothing when there is no match.
    ''' </summary>
    Function UID(ByVal dUID As Long) As CObjBase
        Dim g As CWorldBase
        For Each g In WorldItem
            If g.Serial = dUID Then
                Return g
            End If
        Next
        For Each g In WorldChar
            If g.Serial = dUID Then
                Return g
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The array grows by one slot for each match. When no item has that container serial, the
    ''' result is a zero-length array, not Nothing.
    ''' </summary>
    Function GetContItem(ByVal ContUID As Integer) As CObjBase()
        Dim Objects(-1) As CObjBase
        Dim i As CWorldItem
        For Each i In WorldItem
            If i.Cont = ContUID Then
                ReDim Preserve Objects(Objects.Length)
                Objects(UBound(Objects)) = i
            End If
        Next
        Return Objects
    End Function

End Class
