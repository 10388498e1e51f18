' Edits a tree of character classes stored through the MySQL-backed types, with each class's
' skills, armor level and facultes. On load it builds one label and text box pair per skill, then
' fills the tree with the root classes and, recursively, their subclasses; each node's Tag holds
' its CClass. Selecting a node runs LoadClass, and the edit handlers then write changes back into
' the CClass in the selected node's Tag. Skill values are shown with one decimal but kept as
' integers in tenths. Save runs FixFacClass over the Classes array and saves each class not marked
' saved, so adding or removing a class must also update that array.
Imports Garvadex.MySQL
Imports Garvadex.UltimaOnline
Imports Garvadex.MySQL.Facultes

Public Class frmMain

#Region "Declarations"

    ''' <summary>
    ''' Flat list of classes that Save walks and that ReloadFacListView searches for a parent;
    ''' tlAddSubClass_Click grows it and tlRemoveClass_Click shrinks it.
    ''' </summary>
    Dim Classes As CClass()
    ''' <summary>
    ''' Faculte catalog, searched by ID to turn a class's CFacultesValue entries into names,
    ''' descriptions, max levels and enabled flags.
    ''' </summary>
    Dim Facultes As CFacultes()
    ''' <summary>
    ''' One text box is built per entry, and the same array is passed to GetTotalSkill for the
    ''' total.
    ''' </summary>
    Dim Skills As CSkill()

#End Region

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim frm As New frmFacultes
        frm.Show()
    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim i As Integer
        Dim sf As New CSkillFile(New CUltimaOnlineClient)

        Facultes = CFacultes.GetFacultes
        Skills = CSkill.GetSkills

        Dim margin As Integer = 5
        Dim X As Integer = margin
        Dim Y As Integer = margin

        ' Count of skill names, used below as the divisor that decides when to start a new column.
        i = CSkill.SkillsName.Length

        For Each s As CSkill In Skills
            Dim lbl As New Label
            lbl.Text = s.Key
            lbl.TextAlign = ContentAlignment.MiddleLeft

            lbl.Size = New Drawing.Size(120, 20)

            Dim txt As New TextBox
            txt.Text = FormatNumber(0, 1, TriState.True, TriState.UseDefault, TriState.False)
            ' The skill ID in Tag is how LoadClass and txt_KeyLostFocus tell skill boxes from the
            ' labels, which have no Tag.
            txt.Tag = s.ID
            txt.Width = 50

            lbl.Left = X
            lbl.Top = Y

            txt.Left = lbl.Left + lbl.Width + margin
            txt.Top = lbl.Top

            AddHandler txt.KeyDown, AddressOf txt_KeyDown
            AddHandler txt.LostFocus, AddressOf txt_KeyLostFocus

            pnClasses.Controls.Add(lbl)
            pnClasses.Controls.Add(txt)

            ' Each pair moves down by the 20 pixel label height plus the 5 pixel margin, 25 pixels
            ' per row.
            Y += lbl.Height + margin


            ' Starts a new column once Y passes a third of the total row height. With 30 skill
            ' names the limit is 25 * 10 = 250; after the tenth pair Y is 5 + 250 = 255, so the
            ' next pair goes back to the top, 120 + 50 + 10 = 180 pixels to the right.
            If Y > (((margin + lbl.Height) * (i / 3))) Then
                Y = margin
                X += lbl.Width + txt.Width + margin * 2
            End If
        Next

        Classes = CClass.GetClasses

        trvClasses.Nodes.Clear()
        trvClasses.BeginUpdate()

        For Each c As CClass In Classes
            ' Only classes with ParentUID 0 become roots; Expand attaches everything below them
            ' from SubClasses.
            If (c.ParentUID = 0) Then
                Dim nd As New TreeNode
                nd.Text = c.Name
                nd.Tag = c

                Expand(nd)
                trvClasses.Nodes.Add(nd)
            End If
        Next

        trvClasses.EndUpdate()

        ' Wired here instead of by Handles, so a name edit is committed when the box loses focus,
        ' not on each keystroke.
        AddHandler txtName.LostFocus, AddressOf Name_LostFocus
    End Sub

    ''' <summary>
    ''' This runs on every TextChanged, including when LoadClass fills the box. It does nothing
    ''' without a selected node.
    ''' </summary>
    Public Sub Desc_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txtDesc.TextChanged
        If trvClasses.SelectedNode Is Nothing Then Exit Sub
        Dim c As CClass = CType(trvClasses.SelectedNode.Tag, CClass)
        Dim txt As TextBox = CType(sender, TextBox)

        c.Desc = txt.Text
    End Sub

    Public Sub Name_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        If trvClasses.SelectedNode Is Nothing Then Exit Sub
        Dim c As CClass = CType(trvClasses.SelectedNode.Tag, CClass)

        ' Both the node text and the class name change, keeping the tree label in step with the
        ' class.
        trvClasses.SelectedNode.Text = txtName.Text
        c.Name = txtName.Text
    End Sub

    Public Sub txt_KeyLostFocus(ByVal sender As Object, ByVal e As EventArgs)
        If trvClasses.SelectedNode Is Nothing Then Exit Sub
        Dim c As CClass = CType(trvClasses.SelectedNode.Tag, CClass)
        Dim txt As TextBox = CType(sender, TextBox)

        ' Numeric input is reformatted to one decimal without digit grouping; anything else falls
        ' back to 0.0.
        If IsNumeric(txt.Text) = True Then
            txt.Text = FormatNumber(txt.Text, 1, TriState.True, TriState.False, TriState.False)
        Else
            txt.Text = FormatNumber(0, 1, TriState.True)
        End If

        ' Converts the display value to tenths, so "12.5" becomes 125; the missing group separator
        ' keeps CDbl able to parse it.
        Dim lvl As Integer = CInt(CDbl(txt.Text) * 10)

        If txt.Tag IsNot Nothing Then
            c.SetSkillValue(CType(txt.Tag, Integer), lvl)
        End If

        ' Goldenrod marks any nonzero skill, the same rule LoadClass uses.
        If lvl > 0 Then
            txt.BackColor = Color.Goldenrod
        Else
            txt.BackColor = SystemColors.Window
        End If

        ' The class total is in tenths too, so it is divided by ten for display.
        txtTotal.Text = FormatNumber(c.GetTotalSkill(Skills) / 10, 1, TriState.True, TriState.False, TriState.False)
    End Sub

    Public Sub LoadClass(ByVal cl As CClass)
        txtName.Text = cl.Name
        txtDesc.Text = cl.Desc
        nbArmorLVL.Value = cl.ArmorLvl

        For Each c As Control In pnClasses.Controls
            ' Only skill boxes carry a Tag, so labels are skipped.
            If c.Tag IsNot Nothing Then

                Dim Skill_ID As Integer = CInt(c.Tag)
                Dim val As Integer = cl.GetSkillValue(Skill_ID)
                ' Stored tenths back to display form: 125 shows as 12.5.
                c.Text = FormatNumber(val / 10, 1, TriState.True, TriState.False, TriState.False)

                If val > 0 Then
                    c.BackColor = Color.Goldenrod
                Else
                    c.BackColor = SystemColors.Window
                End If
            End If
        Next

        txtTotal.Text = FormatNumber(cl.GetTotalSkill(Skills) / 10, 1, TriState.True, TriState.False, TriState.False)
        ReloadFacListView(cl)
    End Sub

    Public Sub txt_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' KeyData includes modifiers, so combinations such as Shift plus a digit fall into Case
        ' Else and are suppressed; unmodified digits, period, decimal, backspace and delete pass
        ' through.
        Select Case e.KeyData
            Case Keys.NumPad0, Keys.NumPad1, Keys.NumPad2, Keys.NumPad3, Keys.NumPad4, Keys.NumPad5, Keys.NumPad6, Keys.NumPad7, Keys.NumPad8, Keys.NumPad9
            Case Keys.D0, Keys.D1, Keys.D2, Keys.D3, Keys.D4, Keys.D5, Keys.D6, Keys.D7, Keys.D8, Keys.D9
            Case Keys.OemPeriod, Keys.Decimal
            Case Keys.Back, Keys.Delete

            Case Else
                e.Handled = False

                e.SuppressKeyPress = True
        End Select
    End Sub

    ''' <summary>
    ''' Depth-first recursion: a node's whole subtree is built before the caller adds it to the
    ''' tree.
    ''' </summary>
    Public Sub Expand(ByVal n As TreeNode)
        For Each c As CClass In CType(n.Tag, CClass).SubClasses
            Dim nd As New TreeNode
            nd.Text = c.Name
            nd.Tag = c
            n.Nodes.Add(nd)

            Expand(nd)
        Next
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Save()
        Application.Exit()
    End Sub

    Private Sub mnuClasses_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles mnuClasses.Opening
        ' Cancelling the menu without a selection is what lets the menu items below read
        ' SelectedNode without a check.
        If trvClasses.SelectedNode Is Nothing Then e.Cancel = True
    End Sub

    Private Sub tlAddSubClass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tlAddSubClass.Click
        Dim c As CClass = CType(trvClasses.SelectedNode.Tag, CClass)

        Dim frm As New frmNewClass()
        If (frm.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            Dim n As New TreeNode()
            n.Text = frm.className

            ' AddSubClass returns the new CClass, which becomes the node's Tag like every other
            ' node.
            n.Tag = c.AddSubClass(frm.className)
            trvClasses.SelectedNode.Nodes.Add(n)
            ' The new class joins the classes that Save writes.
            ReDim Preserve Classes(Classes.Length)
            ' ReDim Preserve grows the array by one, so the new class lands at the last index.
            Classes(UBound(Classes)) = CType(n.Tag, CClass)
        End If
    End Sub

    Private Sub trvClasses_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles trvClasses.AfterSelect
        If trvClasses.SelectedNode IsNot Nothing Then
            LoadClass(CType(trvClasses.SelectedNode.Tag, CClass))
        End If
    End Sub

    Private Sub ReloadFacListView(ByVal cl As CClass)
        lstFac.Items.Clear()

        ' The parent is found by matching ClassUID to this class's ParentUID; for a root class
        ' this yields Nothing unless some class has UID 0.
        Dim ParentClass As CClass = Array.Find(Classes, Function(C As CClass) ((C.ClassUID = cl.ParentUID)))

        For Each cfv As CFacultesValue In cl.Facultes
            ' A per-iteration local gives the lambda below its own copy to compare against.
            Dim fv As CFacultesValue = cfv

            Dim fac As CFacultes = Array.Find(Facultes, Function(F As CFacultes) ((F.ID = fv.FacultesID)))

            ' Facultes missing from the catalog or disabled are left out of the list.
            If (fac Is Nothing = False) Then
                If fac.Enabled Then
                    Dim itm As New ListViewItem()
                    itm.ImageIndex = 0
                    itm.Text = fac.Name
                    itm.Tag = fv

                    Dim nv As New ListViewItem.ListViewSubItem()
                    nv.Text = fv.FacNiveau & "/" & fac.MaxLvl

                    Dim ds As New ListViewItem.ListViewSubItem()
                    ds.Text = fac.Desc
                    itm.SubItems.Add(nv)
                    itm.SubItems.Add(ds)

                    If ParentClass Is Nothing = False Then

                        ' Stays 0 when the parent lacks this faculte, so any positive level is
                        ' then highlighted.
                        Dim ParentLvl As Integer = 0

                        For Each fv2 As CFacultesValue In ParentClass.Facultes
                            If fv2.FacultesID = fv.FacultesID Then
                                ParentLvl = fv2.FacNiveau
                                Exit For
                            End If
                        Next

                        ' Lavender marks facultes the class holds above its parent, such as level
                        ' 3 against the parent's 2.
                        If ParentLvl < fv.FacNiveau Then
                            itm.BackColor = Color.Lavender
                        End If
                    End If

                    lstFac.Items.Add(itm)
                End If
            End If
        Next

        For Each col As ColumnHeader In lstFac.Columns
            ' A width of -2 sizes each column to fit its header and contents.
            col.Width = -2
        Next
    End Sub

    ''' <summary>
    ''' Sets every faculte and every skill of each class to the value it already reads back; Save
    ''' runs this before writing.
    ''' </summary>
    Private Sub FixFacClass()
        For Each c As CClass In Classes
            For Each f As CFacultesValue In c.Facultes
                c.SetFaculte(f.FacultesID, f.FacNiveau)
            Next

            For Each sk As CSkill In Skills
                c.SetSkillValue(sk.ID, c.GetSkillValue(sk.ID))
            Next
        Next
    End Sub

    Private Sub Save()
        Me.Cursor = Cursors.WaitCursor

        ' Lets the wait cursor appear before the save work begins.
        Application.DoEvents()

        FixFacClass()

        For Each c As CClass In Classes
            If c.IsSaved = False Then
                c.Save("")
            End If
        Next

        Me.Cursor = Cursors.Default

    End Sub

    Private Sub ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click
        Save()
    End Sub

    Private Sub nbArmorLVL_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles nbArmorLVL.ValueChanged
        If trvClasses.SelectedNode Is Nothing Then Exit Sub
        Dim c As CClass = CType(trvClasses.SelectedNode.Tag, CClass)

        c.ArmorLvl = Convert.ToInt32(nbArmorLVL.Value)
    End Sub

    Private Sub ModificationDesFacultésToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModificationDesFacultésToolStripMenuItem.Click
        Dim frm As New frmFacultes
        frm.ShowDialog()
    End Sub

    Private Sub UpdateFacultésGroupToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUpdateGroup.Click
        For Each gr As CFacultes_grp In CFacultes_grp.GetFacultes_Grp
            ' Each group's name is assigned to itself and the group is then saved.
            gr.GroupName = gr.GroupName

            gr.Save()
        Next
    End Sub

    Private Sub cmdAjouter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAjouter.Click
        If trvClasses.SelectedNode Is Nothing Then Exit Sub
        ' The dialog gets the catalog and the selected class; the list is rebuilt only when it
        ' returns OK.
        Dim frm As New FrmChooseFac(Facultes, CType(trvClasses.SelectedNode.Tag, CClass))

        If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
            ReloadFacListView(CType(trvClasses.SelectedNode.Tag, CClass))
        End If
    End Sub

    Private Sub lstFac_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFac.DoubleClick
        If lstFac.SelectedItems.Count <> 0 Then
            Dim frm As New FrmChooseFac(Facultes, CType(trvClasses.SelectedNode.Tag, CClass))

            ' Presets the dialog with the double-clicked entry's faculte and level.
            frm.cboFacultes.SelectedValue = CType(lstFac.SelectedItems(0).Tag, Facultes.CFacultesValue).FacultesID
            frm.nbNiveau.Value = CType(lstFac.SelectedItems(0).Tag, Facultes.CFacultesValue).FacNiveau

            If frm.ShowDialog = Windows.Forms.DialogResult.OK Then
                ReloadFacListView(CType(trvClasses.SelectedNode.Tag, CClass))
            End If
        End If
    End Sub

    Private Sub ExpandToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExpandToolStripMenuItem.Click
        If trvClasses.SelectedNode IsNot Nothing Then
            ' Expands every node in the tree, not only the selected one.
            trvClasses.ExpandAll()
        End If
    End Sub

    Private Sub FixToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FixToolStripMenuItem.Click
        ' Relies on mnuClasses_Opening having guaranteed a selected node.
        Dim cl As CClass = CType(trvClasses.SelectedNode.Tag, CClass)

        cl.FixClass()

    End Sub

    Private Sub tlRemoveClass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tlRemoveClass.Click
        Dim cl As CClass = CType(trvClasses.SelectedNode.Tag, CClass)
        cl.Delete("")
        trvClasses.SelectedNode.Remove()
        ' The deleted class and its subclasses leave the lists that Save walks.
        Classes = Array.FindAll(Classes, Function(c As CClass)
                                             ' Walks up the parent chain; reaching cl means the
                                             ' class is cl or one of its descendants, so it is
                                             ' dropped, while reaching Nothing keeps it.
                                             Do Until c Is Nothing OrElse c Is cl
                                                 c = c.Parent
                                             Loop
                                             Return c Is Nothing
                                         End Function)
        ' Also detaches the class from its parent's SubClasses.
        If cl.Parent IsNot Nothing Then cl.Parent.SubClasses = Array.FindAll(cl.Parent.SubClasses, Function(c As CClass) c IsNot cl)
    End Sub

    Private Sub lstFac_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFac.SelectedIndexChanged
    End Sub

End Class
