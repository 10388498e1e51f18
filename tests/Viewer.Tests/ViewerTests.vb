Imports System.Reflection
Imports DoppelGanger32
Imports Garvadex.UltimaOnline

' The verdata viewer (002) on a client folder made here: each test opens the form on a thread of
' its own, loads the folder and works it through the form's own event handlers.
Public Class ViewerTests
    ' FileID, Index of each verdata entry; an entry's data is "entry" & Index.
    Private Shared ReadOnly Entries(,) As Integer = {{4, &H4010}, {12, 50026}, {12, 60026}, {12, 5}, {30, 3}, {6, 100}, {4, &H10}}
    ''' <summary>
    ''' Built once, when the class is first used; each run deletes and rebuilds the folder, and the
    ''' no-tiledata and saved tests add subfolders inside it.
    ''' </summary>
    Private Shared ReadOnly Client As String = MakeClient()

    Private Shared Function MakeClient() As String
        Dim Dir As String = Path.Combine(Path.GetTempPath(), "viewer-tests")
        If Directory.Exists(Dir) Then Directory.Delete(Dir, True)
        Directory.CreateDirectory(Dir)
        ' tiledata.mul: item &H10 "Plate Helm"; item &H1A "Robe", wearable, worn as anim &H1A.
        Dim TileData(1036287) As Byte
        For Each Item In {New With {.Id = &H10, .Name = "Plate Helm", .Flags = 0, .Anim = 0S},
                          New With {.Id = &H1A, .Name = "Robe", .Flags = &H400000, .Anim = &H1AS}}
            ' Groups of 32 records lie 1188 bytes apart (4 + 32 × 37), with each record 37 bytes
            ' long; for &H10 this gives 428032 + 0 + 4 + 16 × 37 = 428628, and for &H1A it gives
            ' 428032 + 4 + 26 × 37 = 428998.
            Dim At As Integer = 428032 + (Item.Id \ 32) * 1188 + 4 + (Item.Id Mod 32) * 37
            ' Flags is an Integer and takes 4 bytes, flags at At; Anim is a Short (the S suffix)
            ' and takes 2 bytes at At + 10; the name goes at At + 17.
            BitConverter.GetBytes(Item.Flags).CopyTo(TileData, At)
            BitConverter.GetBytes(Item.Anim).CopyTo(TileData, At + 10)
            Text.Encoding.ASCII.GetBytes(Item.Name).CopyTo(TileData, At + 17)
        Next
        ' Every other byte stays zero, so all other items have no flags and empty names.
        File.WriteAllBytes(Path.Combine(Dir, "tiledata.mul"), TileData)
        Dim Count As Integer = Entries.GetLength(0)
        Using W As New BinaryWriter(File.Create(Path.Combine(Dir, "verdata.mul")))
            W.Write(Count)
            ' Data begins after the 4-byte count and one 20-byte header per entry: with 7 entries
            ' the first data sits at 4 + 140 = 144, the Lookup the first row shows.
            Dim Offset As Integer = 4 + 20 * Count
            For i As Integer = 0 To Count - 1
                ' Each header holds five Int32 values: FileID, Index, offset, length and an extra
                ' of 0.
                W.Write(Entries(i, 0)) : W.Write(Entries(i, 1)) : W.Write(Offset) : W.Write(Data(Entries(i, 1)).Length) : W.Write(0)
                ' Data follows in entry order, each right after the previous one: "entry16400" is
                ' 10 bytes, so the second entry starts at 154.
                Offset += Data(Entries(i, 1)).Length
            Next
            For i As Integer = 0 To Count - 1
                W.Write(Data(Entries(i, 1)))
            Next
        End Using
        Return Dir
    End Function

    ''' <summary>
    ''' Entry data is the ASCII text "entry" followed by its Index, so each entry's content
    ''' identifies it.
    ''' </summary>
    Private Shared Function Data(ByVal Index As Integer) As Byte()
        Return Text.Encoding.ASCII.GetBytes("entry" & Index)
    End Function

    ' Runs Body on a thread of its own with the form shown and the client loaded; rethrows its failure.
    Private Shared Sub WithForm(ByVal Body As Action(Of frmUltimaOnlineClient), Optional ByVal Folder As String = Nothing)
        Dim Failure As Exception = Nothing
        Dim T As New Threading.Thread(Sub()
                                          Try
                                              Using Form As New frmUltimaOnlineClient
                                                  Form.Show()
                                                  ' LoadClient runs right after Show, so every Body
                                                  ' sees the list already filled.
                                                  Form.LoadClient(If(Folder, Client))
                                                  Body(Form)
                                              End Using
                                          Catch ex As Exception
                                              Failure = ex
                                          End Try
                                      End Sub)
        T.SetApartmentState(Threading.ApartmentState.STA)
        T.Start() : T.Join()
        If Failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(Failure).Throw()
    End Sub

    Private Shared Sub Fire(ByVal Form As Form, ByVal Handler As String, ByVal e As EventArgs)
        ' Handlers must be non-public instance methods of frmUltimaOnlineClient, and the form is
        ' passed as the sender.
        GetType(frmUltimaOnlineClient).GetMethod(Handler, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Form, {Form, e})
    End Sub

    Private Shared Function List(ByVal Form As Form) As ListView
        ' The Control returned by Find is narrowed to ListView without a cast, which needs Option
        ' Strict Off.
        Return Form.Controls.Find("lstVerdata", True)(0)
    End Function

    Private Shared Function Column(ByVal Form As Form, ByVal c As Integer) As String()
        Return List(Form).Items.Cast(Of ListViewItem).Select(Function(r) r.SubItems(c).Text).ToArray()
    End Function

    Private Shared Function Total(ByVal Form As Form) As String
        Return Form.Controls.Find("lblTotalVerdata", True)(0).Text
    End Function

    <Fact> Public Sub StartListsEveryEntryAndTheTotal()
        WithForm(Sub(Form)
                     Assert.Equal({"FileID", "Index", "Lookup", "Length", "Extra", "Friendly Info"}, List(Form).Columns.Cast(Of ColumnHeader).Select(Function(h) h.Text))
                     Dim Row = List(Form).Items(0).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text)
                     ' First entry: Index &H4010 = 16400, data at 144, "entry16400" is 10 bytes,
                     ' and &H4010 - &H4000 = &H10 gives the name Plate Helm.
                     Assert.Equal({CVerdata.TFileID.Art.ToString, "16400", "144", "10", "0", "Plate Helm"}, Row)
                     ' &H10 shows as 16, and the rows keep the file's order.
                     Assert.Equal({"16400", "50026", "60026", "5", "3", "100", "16"}, Column(Form, 1))
                     Assert.Equal("Total : 7 verdata entries", Total(Form))
                 End Sub)
    End Sub

    ' Art: the item's name (Index - &H4000); wearable gumps from &HC350: the item worn as that anim,
    ' from &HEA60 the woman's; lower gumps, land art (below &H4000) and other files: no name.
    <Theory>
    <InlineData(0, "Plate Helm")>
    <InlineData(1, "Robe (Male) at 1A")>
    <InlineData(2, "Robe (Woman) at 1A")>
    <InlineData(3, "")>
    <InlineData(4, "")>
    <InlineData(6, "")>
    Public Sub FriendlyNameFollowsFileAndIndex(ByVal Row As Integer, ByVal Name As String)
        WithForm(Sub(Form) Assert.Equal(Name, Column(Form, 5)(Row)))
    End Sub

    <Fact> Public Sub WithoutTileDataEveryNameIsEmpty()
        ' A subfolder holding only verdata.mul, with no tiledata.mul.
        Dim Folder As String = Path.Combine(Client, "no-tiledata")
        Directory.CreateDirectory(Folder)
        File.Copy(Path.Combine(Client, "verdata.mul"), Path.Combine(Folder, "verdata.mul"), True)
        WithForm(Sub(Form) Assert.Equal({"", "", "", "", "", "", ""}, Column(Form, 5)), Folder)
    End Sub

    <Fact> Public Sub DoubleClickShowsTheEntrysData()
        WithForm(Sub(Form)
                     List(Form).Items(1).Selected = True
                     ' Row 1 is the entry with Index 50026.
                     Fire(Form, "lstVerdata_DoubleClick", EventArgs.Empty)
                     Dim Viewer As Form = Application.OpenForms.OfType(Of FrmViewVerdataData).Single()
                     ' The viewer decodes the bytes as UTF-32, so the expected text is built the
                     ' same way; the label gives the byte length, 10, and the length of that text.
                     Dim Shown As String = Text.Encoding.UTF32.GetString(Data(50026))
                     Assert.Equal(Shown, Viewer.Controls("TextBox1").Text)
                     Assert.Equal("10 (" & Shown.Length & ")", Viewer.Controls("lblLenght").Text)
                     Viewer.Close()
                 End Sub)
    End Sub

    <Fact> Public Sub DeleteRemovesTheSelectedRowsOnly()
        WithForm(Sub(Form)
                     Dim Opening As New ComponentModel.CancelEventArgs
                     Fire(Form, "mnuEntry_Opening", Opening)
                     ' With no row selected, the entry menu's Opening is cancelled.
                     Assert.True(Opening.Cancel)
                     List(Form).Items(0).Selected = True
                     List(Form).Items(4).Selected = True
                     Opening = New ComponentModel.CancelEventArgs
                     Fire(Form, "mnuEntry_Opening", Opening)
                     Assert.False(Opening.Cancel)
                     Fire(Form, "mnuDeleteEntry_Click", EventArgs.Empty)
                     ' Rows 0 and 4, Indexes 16400 and 3, are gone, and the rest keep their order.
                     Assert.Equal({"50026", "60026", "5", "100", "16"}, Column(Form, 1))
                     Assert.Equal("Total : 5 verdata entries", Total(Form))
                 End Sub)
    End Sub

    <Fact> Public Sub SaveAsWritesTheRemainingEntries()
        Dim Out As String = Path.Combine(Client, "saved")
        Directory.CreateDirectory(Out)
        WithForm(Sub(Form)
                     List(Form).Items(2).Selected = True
                     Fire(Form, "mnuDeleteEntry_Click", EventArgs.Empty)
                     ' Once the save dialog is up, the file name goes in its focused box and Save is clicked.
                     Dim Typist As New Timer With {.Interval = 500}
                     AddHandler Typist.Tick, Sub()
                                                 Typist.Stop()
                                                 ' The save dialog is taken to be the last form
                                                 ' opened, and the timer stops itself first so it
                                                 ' acts only once.
                                                 Dim Dialog As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                                                 Dialog.Controls.OfType(Of ComboBox).First(Function(c) c.Focused).Text = Path.Combine(Out, "verdata.mul")
                                                 Dialog.Controls.OfType(Of Button).First(Function(b) b.Text = "Save").PerformClick()
                                             End Sub
                     Typist.Start()
                     ' The handler blocks in the save dialog, and the timer ticks during that
                     ' time.
                     Fire(Form, "cmdVerdataSaveAs_Click", EventArgs.Empty)
                 End Sub)
        Dim Saved = New CVerdata(New CUltimaOnlineClient(New DirectoryInfo(Out))).VerdataData
        ' Row 2, Index 60026, is left out; the saved file keeps the other entries in their order,
        ' with their data.
        Assert.Equal({&H4010, 50026, 5, 3, 100, &H10}, Saved.Select(Function(e) e.Index))
        For Each Entry In Saved
            Assert.Equal(Data(Entry.Index), Entry.GetData)
        Next
    End Sub

    <Fact> Public Sub ColumnClickSortsThenReverses()
        WithForm(Sub(Form)
                     Fire(Form, "lstVerdata_ColumnClick", New ColumnClickEventArgs(1))
                     ' Sorting compares the column text, so "100" comes before "16" and "3".
                     Assert.Equal({"100", "16", "16400", "3", "5", "50026", "60026"}, Column(Form, 1))
                     Fire(Form, "lstVerdata_ColumnClick", New ColumnClickEventArgs(1))
                     ' A second click on the same column reverses the order.
                     Assert.Equal({"60026", "50026", "5", "3", "16400", "16", "100"}, Column(Form, 1))
                 End Sub)
    End Sub
End Class
