''' <summary>
''' Parses a text world save, line by line, into character and item objects that are collected in
''' two ArrayLists. A bracketed header line first closes the object under construction, then may
''' start a new one; each later non-blank line is passed, with its line number, to that object's
''' r_WriteVal. The last pending object is added once the file ends. World is set from the caller's
''' world before parsing, and each new object gets the same reference.
''' </summary>
Public Class CWorldSave
    Inherits DoppelGangerClass.CScriptObj

    Public CWorldCharArray As New ArrayList
    Public CWorldItemArray As New ArrayList

    Public World As CWorld

    Public Sub GetWorldFromSave(ByVal FilePath As String, ByVal dWorld As CWorld)

        Console.WriteLine("Loading " & FilePath)
        World = dWorld

        Dim WorldChar As CWorldChar = Nothing
        Dim WorldItem As CWorldItem = Nothing

        Dim FileHadle, LineNumber As Integer
        Dim line, newline As String
        Dim ReaderPart As T_WorldPart = T_WorldPart.None

        FileHadle = FreeFile()
        FileOpen(FileHadle, FilePath, OpenMode.Input)
        Try
        Do While Not EOF(FileHadle)
            ' Double quotes are stripped from every line before anything else runs, so neither
            ' header matching nor r_WriteVal ever sees them.
            line = LineInput(FileHadle).Replace(Chr(34), "")
            LineNumber = LineNumber + 1

            ' The lowercased, comment-free copy is used only for detection; r_WriteVal receives
            ' the original casing with comments removed.
            newline = RemoveComments(line.Trim.ToLower)
            Dim FirstWord As String = FirstPart(newline).ToLower

            ' Every header, including [sector] and [eof], first stores the object in progress, so
            ' each object ends at the next header of any kind.
            If Left(newline, 1) = "[" Then
                ' Here i have to check if it is a part of the World
                ' [ICON_APPLE]
                ' [ITEM 0273]
                ' [NPC 0336]
                ' [eof]
                If Not WorldChar Is Nothing Then
                    Me.CWorldCharArray.Add(WorldChar)
                    WorldChar = Nothing
                End If
                If Not WorldItem Is Nothing Then
                    Me.CWorldItemArray.Add(WorldItem)
                    WorldItem = Nothing
                End If

                Select Case FirstWord
                    Case "[wc"
                        WorldChar = New CWorldChar(CWorldBase.TWorldType.CWorldChar)
                        WorldChar.World = dWorld
                        ' Substring(4) drops the four-character prefix; for example, "[WC c_man]"
                        ' becomes "c_man]", and then "c_man".
                        WorldChar.BaseID = RemoveComments(line).Trim.Substring(4).Replace("]", "").Trim.ToLower
                        ReaderPart = T_WorldPart.WorldChar
                    Case "[wi"
                        WorldItem = New CWorldItem(CWorldBase.TWorldType.CWorldItem)
                        WorldItem.World = dWorld
                        WorldItem.BaseID = RemoveComments(line).Trim.Substring(4).Replace("]", "").Trim.ToLower
                        ReaderPart = T_WorldPart.WorldItem
                    Case "[sector"
                        ReaderPart = T_WorldPart.None
                    Case "[eof]"
                        ReaderPart = T_WorldPart.None
                    Case Else
                        ' Any other header sets the state to None, so the lines after it are
                        ' ignored until the next [wc or [wi.
                        ReaderPart = T_WorldPart.None
                End Select
            Else
                ' Item part
                If Not WorldItem Is Nothing Then
                    If ReaderPart = T_WorldPart.WorldItem Then
                        ' Blank lines, and lines that are empty once comments are removed, are
                        ' skipped.
                        If Not newline.Trim = "" Then
                            WorldItem.r_WriteVal(RemoveComments(line.Trim), LineNumber)
                        End If
                    End If
                End If
                If Not WorldChar Is Nothing Then
                    If ReaderPart = T_WorldPart.WorldChar Then
                        If Not newline.Trim = "" Then
                            WorldChar.r_WriteVal(RemoveComments(line.Trim), LineNumber)
                        End If
                    End If
                End If

            End If
        Loop
        Finally
            ' The file is closed even if r_WriteVal throws; in that case, the final flush below
            ' does not run.
            FileClose(FileHadle)
        End Try
        ' This flushes the last object when the file ends without a closing header.
        If Not WorldItem Is Nothing Then
            Me.CWorldItemArray.Add(WorldItem)
            WorldItem = Nothing
        End If
        If Not WorldChar Is Nothing Then
            Me.CWorldCharArray.Add(WorldChar)
            WorldChar = Nothing
        End If
    End Sub

    Public Enum T_WorldPart
        None
        WorldChar
        WorldItem
        WorldPage
    End Enum

    Public Event LogEvent(ByVal message As String)

End Class
