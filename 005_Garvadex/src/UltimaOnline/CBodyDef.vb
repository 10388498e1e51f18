' Parses lines of the form "BaseID {id, id, ...} Color" into entries, lets callers look one up by
' BaseID, and writes the list back in the same shape. Both constructors go through Load, which
' fills BodyDefs in file order.
Namespace UltimaOnline
Public Class CBodyDef
    Public BodyDefs As New List(Of CBodyDefEntry)

    Public Sub New(ByVal Fch As IO.FileInfo)
        Call Load(Fch)
    End Sub

    ''' <summary>
    ''' Scans the list in order and returns the first entry whose BaseID equals AnimID, or Nothing
    ''' when no entry matches.
    ''' </summary>
    Public Function GetBodyEntryForAnim(ByVal AnimID As Integer) As CBodyDefEntry
        For Each b As CBodyDefEntry In BodyDefs
            If b.BaseID = AnimID Then Return b
        Next
        Return Nothing
    End Function

    Private Sub Load(ByVal Fch As IO.FileInfo)
        Dim FreeFileHandle As Integer = FreeFile()

        FileOpen(FreeFileHandle, Fch.FullName, OpenMode.Input, OpenAccess.Default, OpenShare.Default)
        Dim Line As String = ""
        Dim cur As CBodyDefEntry

        While Not EOF(FreeFileHandle)
            Line = LineInput(FreeFileHandle).Trim()
            If Line <> "" AndAlso Not Line.StartsWith("#") Then
                ' A line is skipped when "-50000" appears after its first character. IndexOf
                ' returns -1 when the text is absent, so ordinary lines pass this check.
                If Line.IndexOf("-50000") < 1 Then
                    cur = New CBodyDefEntry
                    Dim Temp() As String, Temp2() As String, part1 As String, part2 As String
                    ' For "400 {401, 402} 0", splitting on "{" gives BaseID 400. Splitting the
                    ' rest on "}" leaves "401, 402", which is parsed as NewID [401, 402], and the
                    ' "0" after the brace becomes Color.
                    Temp = Line.Split("{"c)
                    cur.BaseID = Temp(0).Trim
                    part1 = Temp(1)
                    Temp = part1.Split("}"c)
                    part2 = Temp(0).Trim
                    Temp2 = part2.Split(","c)
                    For Each s As String In Temp2
                        cur.NewID.Add(Int16.Parse(s.Trim))
                    Next
                    cur.Color = Temp(1).Trim
                    BodyDefs.Add(cur)
                End If
            End If
        End While

        FileClose(FreeFileHandle)
    End Sub

    Public Sub New(ByVal UoDir As CUltimaOnlineClient)
        Dim FileName As IO.FileInfo = New IO.FileInfo(UoDir.Path.FullName & "\body.def")

        Call Load(FileName)
    End Sub

    Public Sub SaveAs(ByVal TargetFile As IO.FileInfo)
        Dim FreeFileHandle As Integer = FreeFile()
        FileOpen(FreeFileHandle, TargetFile.FullName, OpenMode.Output, OpenAccess.Default, OpenShare.Default)

        For Each body As CBodyDefEntry In BodyDefs
            PrintLine(FreeFileHandle, body.ToString)
        Next

        FileClose(FreeFileHandle)
    End Sub
End Class

Public Class CBodyDefEntry
    Public BaseID As Int16
    Public NewID As List(Of Int16) = New List(Of Short)
    Public Color As Integer


    Public Overrides Function ToString() As String
        Return BaseID.ToString & " {" & Common.Implode(", ", NewID, "") & "} " & Color
    End Function
End Class
End Namespace
