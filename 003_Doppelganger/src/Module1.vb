' Console entry point that reads the path and server name from application settings, then builds
' and initializes a CServer. It then loops over standard input, turning each line into a command
' name and argument and dispatching it to a server or client method. Log events raised by the
' server are handled here: they are appended to a per-day file and echoed to the console. The
' handler is wired through WithEvents, so sc must be assigned before Init for messages raised
' during startup to be caught.
Imports Garvadex.Scripts
Imports Garvadex.UltimaOnline

Module Module1
    ''' <summary>
    ''' WithEvents lets sc_LogEvent attach through its Handles clause to whichever CServer is
    ''' assigned here.
    ''' </summary>
    WithEvents sc As CServer

    Public Sub Main()
        Dim path As String = My.Settings.SpherePath
        Dim servername As String = My.Settings.ServerName

        sc = New CServer(path, servername)
        sc.Init()
        Console.WriteLine("Press '?' for console commands")
        Listen()
    End Sub

    ''' <summary>
    ''' The Logs folder is created on demand before each write. The day's file name uses unpadded
    ''' parts, so month 3 and day 2 give a name ending in _3_2.txt.
    ''' </summary>
    Private Sub sc_LogEvent(ByVal message As String) Handles sc.LogEvent
        If Not IO.Directory.Exists(Environment.CurrentDirectory & "\Logs") Then
            IO.Directory.CreateDirectory(Environment.CurrentDirectory & "\Logs")
        End If

        ' FreeFile returns an unused file number, and the file is closed at once, so no handle
        ' stays open between events.
        Dim idx As Integer = FreeFile()
        FileOpen(idx, Environment.CurrentDirectory & "\Logs\Logs_" & DateTime.Now.Date.Year & "_" & DateTime.Now.Date.Month & "_" & DateTime.Now.Date.Day & ".txt", OpenMode.Append)
        PrintLine(idx, message)
        FileClose(idx)
        Console.WriteLine(message)
    End Sub


#Region "Commands"
    Private Sub Listen()
        Dim continuer As Boolean = False
        Dim msgread As String

        While (Not continuer)
            msgread = Console.ReadLine()
            ' ReadLine returns Nothing once standard input ends, and exiting here avoids calling
            ' Trim on Nothing.
            If msgread Is Nothing Then
                Environment.Exit(0)
            End If
            ' The whole line is lowercased, so every Case label must be lowercase. The help text's
            ' uppercase letters still match, and the argument passed to GetDefnameValue is
            ' lowercased too.
            msgread = msgread.Trim.ToLower
            ' o.Name is matched as the command word, and o.Value supplies the argument that
            ' getdefnameval reads.
            Dim o As New CNameValue(msgread)

            Select Case o.Name.ToLower
                Case "?"
                    Console.WriteLine("Available Commands:")
                    Console.WriteLine("# = Export Leather / Ore Items Scripts")
                    Console.WriteLine("M = Regenerate Craft Menu on MySQL Server")
                    Console.WriteLine("R = Replace statics on map")
                    Console.WriteLine("C = CharactersReport()")
                    Console.WriteLine("F = HTML Report of Faculties")
                    Console.WriteLine("I = Export Verdata/Tiledata/Radarcol/Scripts to New IDs")
                    Console.WriteLine("T = Template Report (???)")
                    Console.WriteLine("E = Export Ressources Data on \Export\Resources.html")
                    Console.WriteLine("ExportSkillClass = Export SkillClass")
                    Console.WriteLine("GetDefnameVal [Name] = Get the defname value of the Defname in parameter.")
                    Console.WriteLine("GenerateScp = Export SCP file of all non-scripted verdata items")
                    Console.WriteLine("ExpandMap = Expand the map to the new file format")
                    Console.WriteLine("Merge = Merge 2 shards files")
                    Console.WriteLine("X = Close Server")
                    Console.WriteLine("PatchVerdata = Export the current verdata.mul to the UO client (.mul files).")
                    Console.WriteLine("S = Show All Functions (Scripts)")
                    Console.WriteLine("RebuildMulFile = Rebuild all UO Mul file excluded unused data (Defrag).")
                    Console.WriteLine("Axis = Export axis scripts.")
                Case "axis"
                    sc.ExportAxisScripts()
                Case "m"
                    Console.WriteLine("ExportBlackSmithMenu()...")
                    sc.ExportBlackSmithMenu()
                Case "rebuildmulfile"
                    sc.UltimaOnlineClient.DefragUOFile()

                Case "s"
                    CFunction.ShowFunctions(sc.Functions)

                Case "#"
                    Console.WriteLine("Executing ExportOreItems()")
                    sc.ExportOreItems()
                    Console.WriteLine("Executing ExportCuirItems()")
                    sc.ExportCuirItems()

                Case "merge"
                    ' The other client is read from a fixed folder, and the merged output goes to
                    ' an Exported subfolder of the current client's path.
                    Dim winner As New CUltimaOnlineClient(New System.IO.DirectoryInfo("C:\Ultima Online 2D\ZyX"))

                    sc.UltimaOnlineClient.MergeWith(winner, New System.IO.DirectoryInfo(sc.UltimaOnlineClient.Path.FullName & "\Exported"))
                Case "generatescp"
                    sc.GenerateScp()

                Case "expandmap"
                    sc.ExpandMap()
                Case "i"
                    sc.InitVerdataExport()
                Case "c"
                    sc.CharactersReport()
                Case "t"
                    sc.TemplateReport()
                ' Apart from end of input, this is the only way out of the loop, because continuer is never set.
                Case "x", "exit", "quit"
                    Environment.Exit(0)
                Case "patchverdata"
                    sc.PatchVerdata()
                Case "test", "e"
                    sc.ResourcesReport()
                Case "getdefnameval"
                    Dim val As String = sc.GetDefnameValue(o.Value)
                    ' An empty string from GetDefnameValue is taken to mean the defname was not
                    ' found.
                    If val <> "" Then
                        Console.WriteLine("value -> '" & val & "'")
                    Else
                        Console.WriteLine("Cannot find DEFNAME '" & o.Value & "'")
                    End If
                ' An empty line also lands here and prints Invalid Command.
                Case Else
                    Console.WriteLine("Invalid Command.")
            End Select
        End While
    End Sub
#End Region

End Module
