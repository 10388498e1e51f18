' Reads a whitespace-separated table of body IDs into a list of entries and writes it back out
' tab-separated. Both constructors go through Load, which tidies the spacing, strips comments and
' parses one entry per line that starts with a digit. BodyConv is public, so callers can edit it
' before SaveAs writes every entry, one per line, in list order.
Namespace UltimaOnline
Public Class CBodyConv
    Public BodyConv As New List(Of CBodyConvEntry)


    Public Sub New(ByVal Fch As IO.FileInfo)
        Call Load(Fch)
    End Sub

    Private Sub Load(ByVal Fch As IO.FileInfo)
        Dim FreeFileHandle As Integer = FreeFile()

        Call FileOpen(FreeFileHandle, Fch.FullName, OpenMode.Input, OpenAccess.Default, OpenShare.Default)
        Try
        Dim Line As String = ""
        Dim Seperator() As Char = {ControlChars.Tab, " "c}
        Dim Temp() As String
        Dim CurBodyConv As CBodyConvEntry

        ' Runs of tabs and spaces are collapsed before splitting so that Split does not produce
        ' empty columns, and a "#" cuts off the rest of the line. For example, with "400  401\t#
        ' x" the double space becomes a tab, the comment is cut off and the trailing tab is
        ' trimmed, which gives BaseID 400, AnimLbr 401 and -1 in the other columns.
        While Not EOF(FreeFileHandle)
            Line = LineInput(FreeFileHandle)
            While Line.IndexOf(ControlChars.Tab & ControlChars.Tab) >= 1
                Line = Line.Replace(ControlChars.Tab & ControlChars.Tab, ControlChars.Tab)
            End While
            While Line.IndexOf("  ") >= 1
                Line = Line.Replace("  ", ControlChars.Tab)
            End While
            While Line.IndexOf(" " & ControlChars.Tab) >= 1
                Line = Line.Replace(" " & ControlChars.Tab, " ")
            End While
            While Line.IndexOf(ControlChars.Tab & " ") >= 1
                Line = Line.Replace(ControlChars.Tab & " ", " ")
            End While
            If Line.IndexOf("#"c) >= 0 Then Line = Line.Substring(0, Line.IndexOf("#"c))
            Line = Line.TrimEnd(Seperator)
            If Line <> "" AndAlso (Not Line.StartsWith("#")) AndAlso IsNumeric(Line(0)) Then
                Temp = Line.Split(Seperator)
                CurBodyConv = New CBodyConvEntry
                CurBodyConv.BaseID = Temp(0)
                ' Columns that are missing from the line keep the -1 default set in
                ' CBodyConvEntry.
                If Temp.Length >= 2 Then CurBodyConv.AnimLbr = Temp(1)
                If Temp.Length >= 3 Then CurBodyConv.AnimAOS = Temp(2)
                If Temp.Length >= 4 Then CurBodyConv.AnimAOW = Temp(3)
                If Temp.Length >= 5 Then CurBodyConv.AnimML = Temp(4)
                BodyConv.Add(CurBodyConv)
            End If
        End While

        Finally
        FileClose(FreeFileHandle)
        End Try
    End Sub
    Public Sub New(ByVal UoDir As CUltimaOnlineClient)
        Dim FileName As IO.FileInfo = New IO.FileInfo(UoDir.Path.FullName & "\bodyconv.def")

        Call Load(FileName)
    End Sub

    Public Sub SaveAs(ByVal TargetFile As IO.FileInfo)
        Dim FreeFileHandle As Integer = FreeFile()
        ' OpenMode.Output replaces any existing file, and the comments and original spacing of the
        ' source file are not written back.
        FileOpen(FreeFileHandle, TargetFile.FullName, OpenMode.Output, OpenAccess.Default, OpenShare.Default)

        For Each BConv As CBodyConvEntry In BodyConv
            PrintLine(FreeFileHandle, BConv.ToString)
        Next

        FileClose(FreeFileHandle)
    End Sub
End Class

Public Class CBodyConvEntry
    Public BaseID As Short
    Public AnimLbr As Short = -1
    Public AnimAOS As Short = -1
    Public AnimAOW As Short = -1
    Public AnimML As Short = -1

    Public Overrides Function ToString() As String
        Return BaseID.ToString & ControlChars.Tab & AnimLbr & ControlChars.Tab & AnimAOS & ControlChars.Tab & AnimAOW & ControlChars.Tab & AnimML
    End Function
End Class
End Namespace
