' Reads a world save text file into lists of characters and items. GetWorldFromSave scans it line
' by line. A line starting with "[" closes the record being built and adds it to its list; a "[wc"
' or "[wi" header then starts a new record, and any other header stops property collection. Other
' non-blank lines are passed to the current record's r_WriteVal together with the line number.
' CWorldItem.SetProperty maps property names onto that class's fields.
Namespace Scripts

Public Class CWorldSave
    Public Event LogEvent(ByVal message As String)
    ''' <summary>
    ''' These lists are never cleared, so loading a second file on the same instance appends to what
    ''' the first one produced.
    ''' </summary>
    Public CWorldCharArray As New List(Of CWorldChar)
    Public CWorldItemArray As New List(Of CWorldItem)
    Public Enum T_WorldPart
        None = 0
        WorldChar = 1
        WorldItem = 2
        WorldPage = 3
    End Enum
    Public World As CWorld
    Sub GetWorldFromSave(ByVal FilePath As String, ByVal dWorld As CWorld)
        Console.WriteLine("Loading " & FilePath)
        Dim Line As Integer
        World = dWorld
        Dim aChar As CWorldChar = Nothing
        Dim FileN As Integer
        Dim Aitem As CWorldItem = Nothing
        Dim L_String As String
        Dim P_String As String
        Dim TWorldPart As T_WorldPart = T_WorldPart.None

        FileN = FreeFile()
        FileOpen(FileN, FilePath, OpenMode.Input)
        Try
        Do While Not EOF(FileN)
            ' Double quotes are removed from every line before anything else, so quoted values
            ' reach the records without their quotes.
            P_String = LineInput(FileN).Replace(Chr(34), "")
            Line = Line + 1
            ' This trimmed, lower-cased, comment-stripped copy is used only to classify the line.
            ' Values are taken from P_String, which keeps its original case.
            L_String = RemoveComments(P_String.Trim.ToLower)
            Dim PartName As String = FirstPart(L_String).ToLower

            Select Case Left(L_String, 1)
                Case "["
                    If Not aChar Is Nothing Then
                        CWorldCharArray.Add(aChar)
                        aChar = Nothing
                    End If
                    If Not Aitem Is Nothing Then
                        CWorldItemArray.Add(Aitem)
                        Aitem = Nothing
                    End If
                    Select Case PartName
                        Case "[wc"
                            aChar = New CWorldChar(CWorldBase.TWorldType.CWorldChar)
                            aChar.World = dWorld
                            ' The base ID comes from the original line: the first four characters
                            ' are dropped, "]" is removed, and the rest is trimmed and
                            ' lower-cased. For example, "[WC Foo]" gives "Foo]" and then "foo".
                            aChar.BaseID = RemoveComments(P_String).Trim.Substring(4).Replace("]", "").Trim.ToLower
                            TWorldPart = T_WorldPart.WorldChar
                        Case "[wi"
                            Aitem = New CWorldItem(CWorldBase.TWorldType.CWorldItem)
                            Aitem.World = dWorld
                            Aitem.BaseID = RemoveComments(P_String).Trim.Substring(4).Replace("]", "").Trim.ToLower
                            TWorldPart = T_WorldPart.WorldItem
                        ' Sector, eof and unrecognised headers leave no record open. Lines after
                        ' them are ignored until the next "[wc" or "[wi" header, and the record
                        ' closed above is already stored.
                        Case "[sector"
                            TWorldPart = T_WorldPart.None
                        Case "[eof]"
                            TWorldPart = T_WorldPart.None
                        Case Else
                            TWorldPart = T_WorldPart.None
                    End Select
                Case Else
                    If Not Aitem Is Nothing Then
                        If TWorldPart = T_WorldPart.WorldItem Then
                            ' Blank lines are skipped. Each value line is passed with its original
                            ' case and the current line number, so that problems can be reported
                            ' against the right line.
                            If L_String.Trim <> "" Then Aitem.r_WriteVal(RemoveComments(P_String.Trim), Line)
                        End If
                    End If
                    If Not aChar Is Nothing Then
                        If TWorldPart = T_WorldPart.WorldChar Then
                            If L_String.Trim <> "" Then aChar.r_WriteVal(RemoveComments(P_String.Trim), Line)
                        End If
                    End If
            End Select
        Loop
        Finally
            FileClose(FileN)
        End Try
        ' Flushes the record that is still open, because the file can end without a closing
        ' header.
        If Not Aitem Is Nothing Then
            CWorldItemArray.Add(Aitem)
            Aitem = Nothing
        End If
        If Not aChar Is Nothing Then
            CWorldCharArray.Add(aChar)
            aChar = Nothing
        End If
    End Sub
End Class

''' <summary>
''' An item record from a world save. Its public fields are filled by SetProperty from the record's
''' name/value lines.
''' </summary>
Public Class CWorldItem
    Inherits CWorldBase
    Public Event LogEvent(ByVal message As String)

    Public Attr As Int64
    Public DispID As String
    Public Cont As Int64
    Public Link As Int64
    Public Type As String
    Public Layer As String
    Public More1 As String
    Public More2 As String
    Public MoreP As CP
    Public Pins() As CP
    Public Amount As Integer = 0
    Public Quality As Integer
    Public RegionFlag As Integer
    Public Sub New(ByVal WType As CWorldBase.TWorldType)
        MyBase.New()
        ' Starts as a zero-length array whose upper bound is -1, so the first "pin" line grows it
        ' to one element and stores at index 0.
        ReDim Pins(-1)
        WorldType = WType
    End Sub
    Overrides Sub SetProperty(ByVal propertyName As String, ByVal propertyValue As String, ByVal line As Integer)
        Dim tProperty As String
        ' The name is trimmed and lower-cased before matching, so " Serial " matches "serial".
        ' Values are only trimmed, except baseid, which is also lower-cased.
        propertyValue = propertyValue.Trim
        tProperty = propertyName.Trim.ToLower
        Select Case tProperty
            Case "baseid"
                BaseID = propertyValue.ToLower
            Case "name"
                Name = propertyValue
            Case "serial"
                Serial = HexaToNumeric(propertyValue)
            Case "dispid"
                DispID = propertyValue
            Case "type"
                Type = propertyValue
            Case "layer"
                Layer = propertyValue
            Case "link"
                Link = HexaToNumeric(propertyValue)
            Case "cont"
                Cont = HexaToNumeric(propertyValue)
            Case "color"
                Color = propertyValue
            Case "p"
                P = New CP(propertyValue)
            Case "attr"
                Attr = HexaToNumeric(propertyValue)
            Case "more1"
                More1 = propertyValue
            Case "more2"
                More2 = propertyValue
            Case "morep"
                MoreP = New CP(propertyValue)
            Case "quality"
                Quality = HexaToNumeric(propertyValue)
            ' These names (author, region.flags, align, charter0 to charter5, member, abbrev) are
            ' accepted and dropped without any log entry.
            Case "author"
            Case "amount"
                Amount = HexaToNumeric(propertyValue)
            Case "timer"
                Timer = HexaToNumeric(propertyValue)
            Case "pin"
                ReDim Preserve Pins(UBound(Pins) + 1)
                Pins(UBound(Pins)) = New CP(propertyValue)
            Case "region.flags"
            Case "align"
            Case "charter0"
            Case "charter1"
            Case "charter2"
            Case "charter3"
            Case "charter4"
            Case "charter5"
            Case "member"
            Case "abbrev"
            Case Else
                ' Any other name is logged with the script file and line number, except names that
                ' begin with "body", which are passed over silently.
                If Left(propertyName.Trim.ToLower, 4) <> "body" Then CLog.Log(ScriptFile, line, "unknown property '" & propertyName & "' for type " & Me.GetType().ToString)
        End Select
    End Sub

    Public Overrides Function GetProperty(ByVal propertyName As String, ByVal Line As Integer) As String
        GetProperty = ""
    End Function
End Class
End Namespace
