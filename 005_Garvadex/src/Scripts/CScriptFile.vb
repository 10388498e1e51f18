' Ties a script file path to a CWorld. The constructor hands the file to CScriptFileReader to load
' its definitions into that world, and SaveAs writes the world's char and item definitions back
' out as script text. CScriptFileException adds the file path and line to error messages.
Namespace Scripts
<Serializable()> _
Public Class CScriptFile
    ' File Properties
    Public FullPath As System.IO.FileInfo
    Private World As CWorld

    Public Sub New(ByVal path As String, ByVal sWorld As CWorld)
        ' Create and load Script File
        FullPath = New System.IO.FileInfo(path)
        World = sWorld

        ' Load Definitions
        Dim Loader As New CScriptFileReader
        ' FullPath and World are both set before Load receives this object.
        Loader.Load(Me, sWorld, path)
    End Sub

    Public Sub SaveAs(ByVal Path As String)
        Dim FileNumeroLibre As Integer = FreeFile()
        ' Output mode replaces any existing file at Path.
        FileOpen(FileNumeroLibre, Path, OpenMode.Output, OpenAccess.Write)
        PrintLine(FileNumeroLibre, "//****************************************************************************")
        PrintLine(FileNumeroLibre, "// Script by : Garvadex / Scribe (Example Shard) ©2001-2004")
        PrintLine(FileNumeroLibre, "// www.example-shard.example")
        PrintLine(FileNumeroLibre, "//****************************************************************************")
        PrintLine(FileNumeroLibre, "//")

        ' Chardefs
        For Each chard As CChardef In World.Chars

            ' Each char definition in the world, then each item definition, gets a blank line and
            ' a separator comment followed by its GetScript lines.
            PrintLine(FileNumeroLibre, "")
            PrintLine(FileNumeroLibre, "// **************************************** ")
            Dim ScriptArray() As String = chard.GetScript()
            For Each ligne As String In ScriptArray
                PrintLine(FileNumeroLibre, ligne)
            Next

        Next

        For Each itemdef As CItemDef In World.Items

            PrintLine(FileNumeroLibre, "")
            PrintLine(FileNumeroLibre, "// **************************************** ")
            Dim ScriptArray() As String = itemdef.GetScript()
            For Each ligne As String In ScriptArray
                PrintLine(FileNumeroLibre, ligne)
            Next

        Next

        PrintLine(FileNumeroLibre, "")
        ' This matches the "[eof]" header that GetAccounts treats as an end marker.
        PrintLine(FileNumeroLibre, "[EOF]")
        FileClose(FileNumeroLibre)
    End Sub

End Class

Public Class CScriptFileException
    Inherits Exception

    Public Sub New(ByVal ScriptFile As CScriptFile, ByVal Line As Integer, ByVal Message As String)
        MyBase.New(String.Format("{0} ({1}, line {2})", Message, If(ScriptFile IsNot Nothing AndAlso ScriptFile.FullPath IsNot Nothing, ScriptFile.FullPath.FullName, ""), Line))
    End Sub
End Class
End Namespace
