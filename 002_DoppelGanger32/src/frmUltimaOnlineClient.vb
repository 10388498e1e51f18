''' <summary>
''' Loads an Ultima Online client folder, lists its verdata entries in a sortable ListView, and lets
''' the user inspect, delete or save them. LoadClient creates UoClient and Verdata, which the later
''' handlers all read, so it must run before the double-click, delete or save handlers use them.
''' Each ListViewItem keeps its CVerdataEntry in Tag, and the viewer and the delete handler read it
''' back from there. Header clicks drive the shared lvwColumnSorter. Deletions update both the list
''' and Verdata before the total label is refreshed.
''' </summary>
Public Class frmUltimaOnlineClient
    Sub LoadClient(ByVal Path As String)
        Me.Text = Path
        lstVerdata.Columns.Clear()
        lstVerdata.Items.Clear()

        ' Replaces any previously loaded client; the columns and items were cleared first so rows
        ' from the old client do not remain.
        UoClient = New Garvadex.UltimaOnline.CUltimaOnlineClient(New IO.DirectoryInfo(Path))
        Verdata = New Garvadex.UltimaOnline.CVerdata(UoClient)

        lstVerdata.Columns.Add("FileID")
        lstVerdata.Columns.Add("Index")
        lstVerdata.Columns.Add("Lookup")
        lstVerdata.Columns.Add("Length")
        lstVerdata.Columns.Add("Extra")
        lstVerdata.Columns.Add("Friendly Info")

        ' Sub-items are added in the same order as the columns above: FileID as the item text,
        ' then Index, Lookup, Length, Extra and the friendly text.
        For Each Entry In Verdata.VerdataData
            Dim NewItem As New ListViewItem

            NewItem.Tag = Entry
            NewItem.Text = Entry.FileID.ToString
            NewItem.SubItems.Add(Entry.Index)
            NewItem.SubItems.Add(Entry.Lookup)
            NewItem.SubItems.Add(Entry.Length)
            NewItem.SubItems.Add(Entry.Extra)

            Dim l_FriendlyText As String = ""
            Select Case Entry.FileID

                Case Garvadex.UltimaOnline.CVerdata.TFileID.Art
                    ' For Art entries at or above &H4000, the tile data row is Index minus 16384
                    ' (&H4000). For example, Index &H4005 reads row 5. Lower indices get no name.
                    If UoClient.TileData IsNot Nothing AndAlso Entry.Index >= &H4000 Then
                        Dim l_Data = UoClient.TileData.GetTileData(Entry.Index - 16384)
                        l_FriendlyText = l_Data.m_Name
                    End If

                ' AnimMul entries get no friendly text.
                Case Garvadex.UltimaOnline.CVerdata.TFileID.AnimMul

                Case Garvadex.UltimaOnline.CVerdata.TFileID.GumpArt
                    If UoClient.TileData IsNot Nothing AndAlso Entry.Index >= &HC350 Then
                        l_FriendlyText = ""

                        Dim l_ID As Integer = Entry.Index
                        Dim l_IsWomanBody As Boolean = False
                        ' Indices from &HEA60 up are labelled as woman bodies and shifted down by
                        ' &H2710 before the common &HC350 offset. So &HEA65 (60005 → 50005 → 5)
                        ' and &HC355 (50005 → 5) both give l_ID 5.
                        If l_ID >= &HEA60 Then
                            l_IsWomanBody = True
                            l_ID = l_ID - &H2710
                        End If

                        l_ID = l_ID - &HC350

                        'Check verdata first
                        Dim l_Counter As Integer = 0
                        ' Scans the patched Art entries for a tile that has flag &H400000 set, an
                        ' m_anim equal to l_ID and a non-empty name. The loop does not stop at a
                        ' match, so the last matching entry decides the text.
                        For Each VerdataData In Verdata.VerdataData
                            If VerdataData.FileID = Garvadex.UltimaOnline.CVerdata.TFileID.Art AndAlso VerdataData.Index >= &H4000 Then
                                l_Counter = VerdataData.Index - &H4000
                                Dim l_TileData As Ultima.ItemData = UoClient.TileData.GetTileData(l_Counter)
                                If (l_TileData.m_Flags And &H400000) = &H400000 AndAlso
                                    l_TileData.m_anim = l_ID AndAlso
                                    l_TileData.m_Name <> "" Then

                                    l_FriendlyText = GetNameFromTiledata(l_Counter, l_IsWomanBody, l_TileData)
                                End If
                            End If
                        Next

                        'Not found ? Check default tiledata
                        If l_FriendlyText = "" Then
                            ' The full item table is searched only when no patched entry matched.
                            ' l_Counter tracks the row position, which appears in hex in the name,
                            ' and again the last match wins.
                            l_Counter = 0
                            For Each l_Data In UoClient.TileData.RawData.ItemTable
                                If (l_Data.m_Flags And &H400000) = &H400000 AndAlso
                                    l_Data.m_anim = l_ID AndAlso
                                    l_Data.m_Name <> "" Then

                                    l_FriendlyText = GetNameFromTiledata(l_Counter, l_IsWomanBody, l_Data)
                                End If

                                l_Counter += 1
                            Next
                        End If

                    End If

            End Select
            ' Every entry gets a sixth sub-item, empty when no name was found, so each row has one
            ' sub-item per column.
            NewItem.SubItems.Add(l_FriendlyText)
            lstVerdata.Items.Add(NewItem)
        Next
        lblTotalVerdata.Text = "Total : " & Verdata.VerdataData.Length & " verdata entries"

        For Each ColumnHeader As ColumnHeader In lstVerdata.Columns
            ' A width of -2 makes each column fit its header and content.
            ColumnHeader.Width = -2
        Next
    End Sub


    ''' <summary>
    ''' Builds text such as "Name (Male) at 1A3" for ItemID 419: the tile name, a body label chosen
    ''' by IsWomanBody, and ItemID in uppercase hex.
    ''' </summary>
    Private Function GetNameFromTiledata(ByVal ItemID As Integer, ByVal IsWomanBody As Boolean, ByVal TileData As Ultima.ItemData) As String
        Dim l_Name As String = ""

        l_Name = TileData.m_Name
        If IsWomanBody Then
            l_Name += " (Woman)"
        Else
            l_Name += " (Male)"
        End If

        l_Name += " at " & Hex(ItemID)
        Return l_Name
    End Function

    ''' <summary>
    ''' Clicking the column already being sorted toggles its direction, and any other column starts
    ''' ascending. From the constructor defaults (column 0, None), a first click on column 0 lands
    ''' in the toggle's Else branch and sets Ascending, since None is not Ascending.
    ''' </summary>
    Private Sub lstVerdata_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lstVerdata.ColumnClick
        ' Hata ayklamas talimatlarn datamz depolayan ListView denetiminden al.
        ' Tklanan stun zaten deerlendirme iin deerlendirici stun mu?
        If (e.Column = lvwColumnSorter.SortColumn) Then
            ' Yksa sralama srasn deitirin.
            If (lvwColumnSorter.Order = System.Windows.Forms.SortOrder.Ascending) Then
                ' ok. 
                lvwColumnSorter.Order = System.Windows.Forms.SortOrder.Descending
            Else
                lvwColumnSorter.Order = System.Windows.Forms.SortOrder.Ascending
            End If
        Else
            ' Yeni stun, yi ykselen sralama dzenini ayarla.
            lvwColumnSorter.SortColumn = e.Column
            lvwColumnSorter.Order = System.Windows.Forms.SortOrder.Ascending
        End If

        ' Sralamay gerekletirmek iin ListView dzenini gncelleyin.
        lstVerdata.Sort()

    End Sub

    ''' <summary>
    ''' The sorter is attached once here. Until a header is clicked its order is None, so Compare
    ''' returns 0 and treats every row as equal.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Deime, ekal dzen iin varsaylan olarak yi ykselen sralama 
        ' sralama srasn ve stun. ListView debudan sonra .
        ' n tasarmc ile, bu deerleri ne gelirse artk olabilir.
        lvwColumnSorter = New ListViewColumnSorter()
        ' listview denetiminin ler sraln atayn.
        lstVerdata.ListViewItemSorter = lvwColumnSorter
    End Sub
    Private lvwColumnSorter As ListViewColumnSorter

    ''' <summary>
    ''' Both fields are set by LoadClient and shared with the handlers below; Verdata stays Nothing
    ''' until a client is loaded.
    ''' </summary>
    Private UoClient As Garvadex.UltimaOnline.CUltimaOnlineClient
    Private Verdata As Garvadex.UltimaOnline.CVerdata = Nothing

    Private Sub lstVerdata_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstVerdata.DoubleClick
        If lstVerdata.SelectedItems.Count > 0 Then
            ' Only the first selected row is opened, using the entry LoadClient stored in its Tag.
            ' The viewer is shown modeless, so several can be open at once.
            Dim Entry As Garvadex.UltimaOnline.CVerdataEntry = lstVerdata.SelectedItems(0).Tag
            Dim Viewer As New FrmViewVerdataData(Entry, UoClient)
            Viewer.Show()
        End If
    End Sub

    Private Sub lstVerdata_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstVerdata.SelectedIndexChanged

    End Sub

    Private Sub mnuEntry_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mnuEntry.Opening
        ' Cancelling when nothing is selected keeps the context menu from opening, so the delete
        ' item is only reachable with a selection.
        If lstVerdata.SelectedItems.Count = 0 Then
            e.Cancel = True
        End If
    End Sub

    Private Sub mnuDeleteEntry_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDeleteEntry.Click
        Me.Cursor = Cursors.WaitCursor
        ' DoEvents lets the wait cursor appear before the removal loop runs.
        Application.DoEvents()

        ' The selected entries are copied first because removing items from the ListView changes
        ' SelectedItems.
        Dim l_EntriesToDelete As New List(Of Garvadex.UltimaOnline.CVerdataEntry)
        For Each Item As ListViewItem In lstVerdata.SelectedItems
            l_EntriesToDelete.Add(Item.Tag)
        Next

        ' Walking from the last index down means RemoveAt only shifts rows already visited, so no
        ' row is skipped.
        Dim l_CurrentIndex As Integer = lstVerdata.Items.Count - 1
        ' BeginUpdate and EndUpdate suppress redrawing while many rows are removed.
        lstVerdata.BeginUpdate()
        While l_CurrentIndex >= 0
            Dim l_CurrentItem As ListViewItem = lstVerdata.Items(l_CurrentIndex)
            Dim l_Entry As Garvadex.UltimaOnline.CVerdataEntry = l_CurrentItem.Tag
            For Each l_EntryToDelete As Garvadex.UltimaOnline.CVerdataEntry In l_EntriesToDelete
                ' Is compares references, so only the exact entry object stored in Tag matches.
                If l_EntryToDelete Is l_Entry Then
                    lstVerdata.Items.RemoveAt(l_CurrentIndex)
                    ' The entry is also removed from Verdata, so the total and a later SaveAs
                    ' reflect the deletion.
                    Verdata.RemoveEntry(l_EntryToDelete)
                    Exit For
                End If
            Next

            l_CurrentIndex -= 1
        End While
        lstVerdata.EndUpdate()
        lblTotalVerdata.Text = "Total : " & Verdata.VerdataData.Length & " verdata entries"

        Me.Cursor = Cursors.Default
    End Sub

    Private Sub cmdVerdataSaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdVerdataSaveAs.Click
        Dim l_Dialog As SaveFileDialog = New SaveFileDialog
        l_Dialog.DefaultExt = ".mul"
        l_Dialog.AddExtension = True

        ' Nothing is written if the dialog is cancelled. DefaultExt with AddExtension appends .mul
        ' to a name typed without an extension.
        If l_Dialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            Verdata.SaveAs(New IO.FileInfo(l_Dialog.FileName))
        End If
    End Sub
End Class
