Imports System.Reflection
Imports Garvadex.MySQL
Imports Garvadex.MySQL.Facultes
Imports Garvadex.UltimaOnline
Imports MySql.Data.MySqlClient

' The forms share the database, the registry's game client folder and the working folder.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The class and faculty editor (004/007) on seed.sql, loaded again before each test: each test runs
' on a thread of its own, opens frmMain and works it through the forms' own handlers; a dialog the
' handler opens is answered from a timer of that thread while it shows.
Public Class LanreZaTests
    ''' <summary>
    ''' Five levels up from the test output folder, where seed.sql and the stubs folder are found
    ''' below; this holds while the build output sits three folders beneath tests/LanreZa.Tests
    ''' (e.g. bin/Debug/&lt;framework&gt;).
    ''' </summary>
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."))
    ''' <summary>
    ''' Set by a dialog's timer callback and read by WithMain once the form's thread has ended;
    ''' WithMain clears it first, and because tests never run in parallel, one shared field serves
    ''' every test.
    ''' </summary>
    Private Shared DialogFailure As Exception

    Public Sub New()
        ' xUnit builds a new instance for each test, so the seed script runs before every test and
        ' each test starts from the same rows, whatever the previous one saved.
        Sql(File.ReadAllText(Path.Combine(Root, "tests/LanreZa.Tests/seed.sql")))
        ' frmMain_Load reads Skills.idx/Skills.mul in the client folder that the registry names.
        Dim Client As New DirectoryInfo(Path.Combine(Root, "stubs/client"))
        Call New CUltimaOnlineClient(Client).WriteUoPath(Client)
    End Sub

    ''' <summary>
    ''' Opens a fresh connection per call and closes it in Finally even when the command throws. It
    ''' returns the first column of the first row, so a multi-statement script such as the seed
    ''' yields a value the caller ignores, and COUNT(*) comes back as a Long, hence the 4L and 0L in
    ''' the assertions.
    ''' </summary>
    Private Shared Function Sql(ByVal Text As String) As Object
        Dim Cn As MySqlConnection = New Garvadex.CBaseClass().CnMySQL
        Cn.Open()
        Try
            Return New MySqlCommand(Text, Cn).ExecuteScalar()
        Finally
            Cn.Close()
        End Try
    End Function

    ' Runs Body on a thread of its own with frmMain shown; rethrows its failure or a dialog's.
    Private Shared Sub WithMain(ByVal Body As Action(Of frmMain))
        Dim Failure As Exception = Nothing
        DialogFailure = Nothing
        Dim T As New Threading.Thread(Sub()
            Try
                ' Using disposes the form whether Body returns, throws or has already closed it.
                Using Main As frmMain = Open()
                    Body(Main)
                End Using
            Catch ex As Exception
                ' Handlers run through Fire are invoked by reflection, which wraps their
                ' exceptions in TargetInvocationException; unwrapping makes the test report the
                ' handler's own exception.
                Failure = If(TryCast(ex, TargetInvocationException)?.InnerException, ex)
            End Try
        End Sub)
        ' The forms and the modal dialogs they open need a single-threaded apartment thread.
        T.SetApartmentState(Threading.ApartmentState.STA)
        T.Start() : T.Join()
        ' A failure in Body takes precedence; a dialog's failure is reported only when Body itself
        ' finished without one.
        If Failure Is Nothing Then Failure = DialogFailure
        ' Rethrowing through ExceptionDispatchInfo keeps the stack trace captured on the form's
        ' thread.
        If Failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(Failure).Throw()
    End Sub

    Private Shared Function Open() As frmMain
        Dim Main As New frmMain
        ' Show without Application.Run starts no message loop; only a modal dialog opened by a
        ' handler pumps messages, and that is when OnDialog's timer gets to tick.
        Main.Show()
        Return Main
    End Function

    ' Answers the next T that shows on this thread; a failure closes it and fails the test.
    Private Shared Sub OnDialog(Of T As Form)(ByVal Answer As Action(Of T))
        ' A Forms timer ticks on the thread that created it and only while messages are pumped, so
        ' OnDialog must be called before the Fire that opens the dialog, because that handler
        ' blocks inside the dialog until it closes.
        Dim Tick As New Timer With {.Interval = 50}
        AddHandler Tick.Tick, Sub()
            ' Only a visible form counts, so a form of the same type that is hidden or not yet
            ' shown is not answered.
            Dim Dialog As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible)
            If Dialog Is Nothing Then Return
            ' Stopped before answering so that a dialog is answered once, even if Answer pumps
            ' messages itself.
            Tick.Stop()
            Try
                Answer(Dialog)
            Catch ex As Exception
                DialogFailure = ex
                ' Closing ends the modal loop, which lets the blocked handler return so that
                ' WithMain can rethrow the stored failure instead of waiting forever.
                Dialog.Close()
            End Try
        End Sub
        Tick.Start()
    End Sub

    Private Shared Sub Fire(ByVal Target As Object, ByVal Handler As String, Optional ByVal Sender As Object = Nothing, Optional ByVal e As EventArgs = Nothing)
        ' Sender defaults to the target itself and e to EventArgs.Empty, and NonPublic lets
        ' Private handlers be reached. A misspelt handler name makes GetMethod return Nothing, and
        ' the call then fails with NullReferenceException.
        Target.GetType().GetMethod(Handler, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(Target, {If(Sender, Target), If(e, EventArgs.Empty)})
    End Sub

    Private Shared Function Ctl(Of T As Control)(ByVal Parent As Control, ByVal Name As String) As T
        ' Searches all nested controls; a missing name throws IndexOutOfRangeException, and a
        ' control of another type fails the cast.
        Return CType(Parent.Controls.Find(Name, True)(0), T)
    End Function

    Private Shared Function Tree(ByVal Main As frmMain) As TreeView
        Return Ctl(Of TreeView)(Main, "trvClasses")
    End Function

    ' Selects the class node by its name path, e.g. "Guerrier/Chevalier".
    Private Shared Function SelectClass(ByVal Main As frmMain, ByVal NamePath As String) As TreeNode
        Dim Nodes As TreeNodeCollection = Tree(Main).Nodes
        Dim Node As TreeNode = Nothing
        For Each Name As String In NamePath.Split("/"c)
            ' Single fails when a level has no node with that text or has more than one.
            Node = Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = Name)
            Nodes = Node.Nodes
        Next
        ' Assigning SelectedNode is how the tests get the editor, through the tree's selection
        ' events, to show that class.
        Tree(Main).SelectedNode = Node
        Return Node
    End Function

    Private Shared Function SkillBox(ByVal Main As frmMain, ByVal SkillID As Integer) As TextBox
        ' Skill boxes are told apart by the skill ID held in their Tag, so every TextBox placed
        ' directly in pnClasses needs a numeric Tag or CInt throws.
        Return Ctl(Of Panel)(Main, "pnClasses").Controls.OfType(Of TextBox).Single(Function(t) CInt(t.Tag) = SkillID)
    End Function

    ' Each row of the faculty list: name, level/max, and whether it is marked above the parent.
    Private Shared Function FacRows(ByVal Main As frmMain) As String()
        ' The " +" mark comes only from the Lavender back colour the form gives the row, e.g.
        ' "Coup puissant 2/3 +".
        Return Ctl(Of ListView)(Main, "lstFac").Items.Cast(Of ListViewItem).Select(Function(i) i.Text & " " & i.SubItems(1).Text & If(i.BackColor = Color.Lavender, " +", "")).ToArray()
    End Function

    <Fact> Public Sub StartShowsTheClassTreeAndABoxPerSkill()
        WithMain(Sub(Main)
            Assert.Equal({"Guerrier", "Mage"}, Tree(Main).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
            Assert.Equal("Paladin", Tree(Main).Nodes(0).Nodes(0).Nodes(0).Text)
            ' One box per skill ID, in panel order from 0 to 5.
            Assert.Equal({0, 1, 2, 3, 4, 5}, Ctl(Of Panel)(Main, "pnClasses").Controls.OfType(Of TextBox).Select(Function(t) CInt(t.Tag)).ToArray())
        End Sub)
    End Sub

    <Fact> Public Sub SelectingAClassShowsItsValuesAndFacultiesAboveItsParent()
        WithMain(Sub(Main)
            SelectClass(Main, "Guerrier/Chevalier")
            Assert.Equal("Guerrier a cheval", Ctl(Of TextBox)(Main, "txtDesc").Text)
            Assert.Equal(3D, Ctl(Of NumericUpDown)(Main, "nbArmorLVL").Value)
            ' ArmsLore comes from the parent; Parrying is the class's own.
            Assert.Equal({"0.0", "30.0", "60.0"}, {SkillBox(Main, 0).Text, SkillBox(Main, 4).Text, SkillBox(Main, 5).Text})
            ' Values are kept in tenths and shown with one decimal: 0 + 300 + 600 = 900 tenths
            ' gives "90.0".
            Assert.Equal("90.0", Ctl(Of TextBox)(Main, "txtTotal").Text)
            ' Both of Chevalier's faculties are above Guerrier's, which holds only Coup puissant
            ' at level 1.
            Assert.Equal({"Coup puissant 2/3 +", "Boule de feu 1/5 +"}, FacRows(Main))
            SelectClass(Main, "Guerrier")
            Assert.Equal({"Coup puissant 1/3"}, FacRows(Main))
        End Sub)
    End Sub

    <Fact> Public Sub EditsAreSavedAndShownOnReopening()
        WithMain(Sub(Main)
            SelectClass(Main, "Guerrier/Chevalier")
            Ctl(Of TextBox)(Main, "txtName").Text = "Chevalier noir"
            ' The handlers are called directly because setting Text raises no LostFocus on a form
            ' that has no focus.
            Main.Name_LostFocus(Nothing, EventArgs.Empty)
            Ctl(Of TextBox)(Main, "txtDesc").Text = "Sombre"
            Ctl(Of NumericUpDown)(Main, "nbArmorLVL").Value = 4
            SkillBox(Main, 0).Text = "12.5"
            Main.txt_KeyLostFocus(SkillBox(Main, 0), EventArgs.Empty)
            ' A value that is not a number becomes 0.0, so the total is 12.5 + 30.0 + 0.0 = 42.5.
            SkillBox(Main, 5).Text = "beaucoup"
            Main.txt_KeyLostFocus(SkillBox(Main, 5), EventArgs.Empty)
            Assert.Equal({"12.5", "0.0", "42.5"}, {SkillBox(Main, 0).Text, SkillBox(Main, 5).Text, Ctl(Of TextBox)(Main, "txtTotal").Text})
            ' Save All; a second, separate frmMain then shows what was written.
            Fire(Main, "ToolStripMenuItem1_Click")
            Using Again As frmMain = Open()
                SelectClass(Again, "Guerrier/Chevalier noir")
                ' Save raised Parrying back to the parent's 50.0.
                Assert.Equal({"Sombre", "4", "12.5", "50.0"}, {Ctl(Of TextBox)(Again, "txtDesc").Text, Ctl(Of NumericUpDown)(Again, "nbArmorLVL").Value.ToString(), SkillBox(Again, 0).Text, SkillBox(Again, 5).Text})
            End Using
        End Sub)
        ' The raised armour level reached the subclass.
        Assert.Equal(4, CInt(Sql("SELECT ArmorLvl FROM classes WHERE name = 'Paladin'")))
    End Sub

    <Fact> Public Sub SkillBoxesTakeOnlyDigitsPointAndDelete()
        WithMain(Sub(Main)
            ' Accepted: main-row and keypad digits, the period, Delete and Backspace; a letter,
            ' the comma and Shift with a digit must be suppressed.
            For Each Key As Keys In {Keys.D1, Keys.NumPad7, Keys.OemPeriod, Keys.Delete, Keys.Back, Keys.A, Keys.Oemcomma, Keys.Shift Or Keys.D1}
                Dim e As New KeyEventArgs(Key)
                Main.txt_KeyDown(SkillBox(Main, 0), e)
                Assert.Equal(Key = Keys.A OrElse Key = Keys.Oemcomma OrElse Key = (Keys.Shift Or Keys.D1), e.SuppressKeyPress)
            Next
        End Sub)
    End Sub

    <Fact> Public Sub ExitSavesFirst()
        WithMain(Sub(Main)
            SelectClass(Main, "Mage")
            Ctl(Of TextBox)(Main, "txtDesc").Text = "Savant"
            ' The exit handler saves before closing, and the check runs outside WithMain, against
            ' the database.
            Fire(Main, "ExitToolStripMenuItem_Click")
        End Sub)
        Assert.Equal("Savant", Sql("SELECT `desc` FROM classes WHERE name = 'Mage'"))
    End Sub

    <Fact> Public Sub AddSubClassMakesAChildOfTheSelectedClassWithItsValues()
        WithMain(Sub(Main)
            Dim Chevalier As TreeNode = SelectClass(Main, "Guerrier/Chevalier")
            ' Registered before the Fire below, whose handler blocks in the dialog until it is
            ' answered.
            OnDialog(Of frmNewClass)(Sub(Dialog)
                Ctl(Of TextBox)(Dialog, "txtName").Text = "Templier"
                Ctl(Of Button)(Dialog, "cmdOK").PerformClick()
            End Sub)
            Fire(Main, "tlAddSubClass_Click")
            ' The new class becomes the last child of the selected Chevalier node.
            Assert.Equal({"Paladin", "Templier"}, Chevalier.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
            ' The parent's armour level reaches the new subclass too.
            Ctl(Of NumericUpDown)(Main, "nbArmorLVL").Value = 5
            Fire(Main, "ToolStripMenuItem1_Click")
        End Sub)
        ' The parent is Chevalier's classuid 3, armour level 5 came down from the parent, and
        ' countParent 2 is the depth below Guerrier.
        Assert.Equal("3 5 2", Sql("SELECT CONCAT(parentuid, ' ', ArmorLvl, ' ', countParent) FROM classes WHERE name = 'Templier'"))
        ' Skills are copied in tenths from Chevalier, shown there as 30.0 and 60.0.
        Assert.Equal("4:300 5:600", Sql("SELECT GROUP_CONCAT(skilluid, ':', value ORDER BY skilluid SEPARATOR ' ') FROM skillclass s JOIN classes c ON c.classuid = s.classuid WHERE c.name = 'Templier'"))
        ' Faculties are copied at Chevalier's levels: 10 is Coup puissant at 2 and 20 is Boule de
        ' feu at 1.
        Assert.Equal("10:2 20:1", Sql("SELECT GROUP_CONCAT(facid, ':', lvl ORDER BY facid SEPARATOR ' ') FROM facclass f JOIN classes c ON c.classuid = f.classid WHERE c.name = 'Templier'"))
    End Sub

    <Fact> Public Sub CancelledNewClassAddsNothing()
        WithMain(Sub(Main)
            SelectClass(Main, "Mage")
            ' Cancel closes the dialog through its own button, so no failure is recorded.
            OnDialog(Of frmNewClass)(Sub(Dialog) Ctl(Of Button)(Dialog, "cmdCancel").PerformClick())
            Fire(Main, "tlAddSubClass_Click")
            Assert.Empty(Tree(Main).SelectedNode.Nodes)
        End Sub)
        ' Still the four seeded classes: Guerrier, Mage, Chevalier and Paladin.
        Assert.Equal(4L, Sql("SELECT COUNT(*) FROM classes"))
    End Sub

    <Fact> Public Sub RemoveClassDeletesItAndItsSubclasses()
        WithMain(Sub(Main)
            SelectClass(Main, "Guerrier/Chevalier")
            ' Removing Chevalier also removes Paladin, its child.
            Fire(Main, "tlRemoveClass_Click")
            Assert.Empty(Tree(Main).Nodes(0).Nodes)
            ' Save All writes nothing of the deleted classes again.
            Fire(Main, "ToolStripMenuItem1_Click")
        End Sub)
        Assert.Equal("Guerrier Mage", Sql("SELECT GROUP_CONCAT(name ORDER BY classuid SEPARATOR ' ') FROM classes"))
        ' Both removed classes have uids above Guerrier's and Mage's 1 and 2, so no skill or
        ' faculty row may remain for them.
        Assert.Equal(0L, Sql("SELECT (SELECT COUNT(*) FROM skillclass WHERE classuid > 2) + (SELECT COUNT(*) FROM facclass WHERE classid > 2)"))
    End Sub

    <Fact> Public Sub FixRaisesSubclassesAndExpandOpensTheTree()
        WithMain(Sub(Main)
            Dim Cancel As New ComponentModel.CancelEventArgs
            Tree(Main).SelectedNode = Nothing
            ' With no class selected the context menu's Opening handler must cancel, so the menu
            ' does not open.
            Fire(Main, "mnuClasses_Opening", e:=Cancel)
            Assert.True(Cancel.Cancel)
            SelectClass(Main, "Guerrier")
            Fire(Main, "FixToolStripMenuItem_Click")
            Tree(Main).CollapseAll()
            Fire(Main, "ExpandToolStripMenuItem_Click")
            ' The check is made on a second-level node, so expanding has to reach below the roots.
            Assert.True(Tree(Main).Nodes(0).Nodes(0).IsExpanded)
            SelectClass(Main, "Guerrier/Chevalier/Paladin")
            ' The handler run on Guerrier has raised Paladin's levels to Chevalier's, so neither
            ' row is marked above the parent.
            Assert.Equal({"Coup puissant 2/3", "Boule de feu 1/5"}, FacRows(Main))
        End Sub)
    End Sub

    <Fact> Public Sub FacultyIsAddedAndRaisedThroughTheChooser()
        WithMain(Sub(Main)
            SelectClass(Main, "Mage")
            OnDialog(Of FrmChooseFac)(Sub(Dialog)
                ' The retired faculty is not offered.
                Assert.Equal({"Boule de feu", "Coup puissant"}, Ctl(Of ComboBox)(Dialog, "cboFacultes").Items.Cast(Of CFacultes).Select(Function(f) f.Name).ToArray())
                Ctl(Of ComboBox)(Dialog, "cboFacultes").SelectedValue = 10
                ' cmdMax sets the level to the faculty's maximum, which gives Coup puissant 3/3.
                Ctl(Of Button)(Dialog, "cmdMax").PerformClick()
                Ctl(Of Button)(Dialog, "cmdOK").PerformClick()
            End Sub)
            Fire(Main, "cmdAjouter_Click")
            Assert.Equal({"Boule de feu 3/5", "Coup puissant 3/3"}, FacRows(Main))
            ' The double-click below edits the selected row, here Boule de feu, first in the list.
            Ctl(Of ListView)(Main, "lstFac").Items(0).Selected = True
            OnDialog(Of FrmChooseFac)(Sub(Dialog)
                Ctl(Of NumericUpDown)(Dialog, "nbNiveau").Value = 4
                Ctl(Of Button)(Dialog, "cmdOK").PerformClick()
            End Sub)
            Fire(Main, "lstFac_DoubleClick")
            Assert.Equal({"Boule de feu 4/5", "Coup puissant 3/3"}, FacRows(Main))
        End Sub)
    End Sub

    <Fact> Public Sub CatalogueEditsAddsAndPrintsFaculties()
        ' A fresh folder for each run, so that an old Facultes.html cannot satisfy the checks.
        Dim Work As String = Path.Combine(Path.GetTempPath(), "lanreza-" & Guid.NewGuid.ToString("N"))
        ' C:\Facultes.html lands in the working folder's C: folder (MONO_IOMAP).
        Directory.CreateDirectory(Path.Combine(Work, "C:"))
        ' The current directory is process-wide, and the test does not restore it.
        Environment.CurrentDirectory = Work
        WithMain(Sub(Main)
            OnDialog(Of frmFacultes)(Sub(Dialog)
                Ctl(Of ComboBox)(Dialog, "cboFacultes").SelectedValue = 20
                Assert.Equal({"Boule de feu", "2", "Magie"}, {Ctl(Of TextBox)(Dialog, "txtNom").Text, Ctl(Of TextBox)(Dialog, "txtAdvRate").Text, Ctl(Of ComboBox)(Dialog, "cboFacultesGrp").Text})
                Ctl(Of TextBox)(Dialog, "txtNom").Text = "Boule de glace"
                Ctl(Of Button)(Dialog, "cmdSave").PerformClick()
                Dim AddNew As ToolStripItem = Ctl(Of BindingNavigator)(Dialog, "BindingNavigator1").AddNewItem
                Assert.True(AddNew.Enabled)
                AddNew.PerformClick()
                ' A new record takes its ID from txtID, so that box must become writable.
                Assert.False(Ctl(Of TextBox)(Dialog, "txtID").ReadOnly)
                ' Each entry is "control:value" split at the colon, so no value may contain one.
                For Each Field In {"txtID:40", "txtNom:Bouclier", "txtAdvRate:1", "txtPrice:80", "txtNiveau:4", "txtlvlScripted:4", "txtDesc:Pare un coup"}
                    Ctl(Of TextBox)(Dialog, Field.Split(":"c)(0)).Text = Field.Split(":"c)(1)
                Next
                Ctl(Of ComboBox)(Dialog, "cboFacultesGrp").SelectedValue = 1
                Ctl(Of Button)(Dialog, "cmdSave").PerformClick()
                ' cmdPrint writes Facultes.html; closing the dialog afterwards ends its modal loop
                ' so the menu handler returns.
                Ctl(Of Button)(Dialog, "cmdPrint").PerformClick()
                Dialog.Close()
            End Sub)
            Fire(Main, "ModificationDesFacultésToolStripMenuItem_Click")
        End Sub)
        Assert.Equal("Boule de glace", Sql("SELECT name FROM facultes WHERE id = 20"))
        ' groupid 1 comes from the group combo, and the last field, enabled, is 1 for the new
        ' faculty.
        Assert.Equal("Bouclier 1 4 Pare un coup 1", Sql("SELECT CONCAT_WS(' ', name, groupid, maxlvl, `desc`, enabled) FROM facultes WHERE id = 40"))
        Dim Html As String = File.ReadAllText(Path.Combine(Work, "C:", "Facultes.html"))
        Assert.Contains("<h2>Mêlée</h2>", Html)
        ' Faculties are listed under one heading per group: the new Bouclier sits in the Mêlée
        ' section, before the Magie heading, and the renamed faculty comes after that heading.
        Assert.True(Html.IndexOf("<td>Bouclier</td>") < Html.IndexOf("<h2>Magie</h2>") AndAlso Html.IndexOf("<h2>Magie</h2>") < Html.IndexOf("<td>Boule de glace</td>"))
    End Sub

    <Fact> Public Sub UpdateGroupsRewritesEveryGroup()
        ' A third group with accented letters, so the rewrite is also checked on a row the seed
        ' does not hold.
        Sql("INSERT INTO facultes_grp (groupid, groupname) VALUES (3, 'Défense à distance')")
        WithMain(Sub(Main) Fire(Main, "UpdateFacultésGroupToolStripMenuItem_Click"))
        ' The raw column text read by this query differs from the names the class returns below,
        ' and both forms are pinned for every group, the inserted one included; ChrW(160) is
        ' spelled out because that character cannot be seen in a literal.
        Assert.Equal("MÃªlÃ©e Magie DÃ©fense Ã" & ChrW(160) & " distance", Sql("SELECT GROUP_CONCAT(groupname ORDER BY groupid SEPARATOR ' ') FROM facultes_grp"))
        Assert.Equal({"Mêlée", "Magie", "Défense à distance"}, CFacultes_grp.GetFacultes_Grp().Select(Function(g) g.GroupName).ToArray())
    End Sub

    <Fact> Public Sub ClassValuesComeDownTheTreeAndAreRaisedNeverLowered()
        ' Magery, ID 25, is given 300 tenths on class 2, Mage.
        Sql("INSERT INTO Skill (id, `key`, title, defname) VALUES (25, 'Magery', 'Mage', 'skill_magery'); INSERT INTO skillclass (classuid, skilluid, value) VALUES (2, 25, 300)")
        Dim Classes As CClass() = CClass.GetClasses()
        Dim Guerrier As CClass = Classes.Single(Function(c) c.Name = "Guerrier")
        Dim Chevalier As CClass = Classes.Single(Function(c) c.Name = "Chevalier")
        Dim Paladin As CClass = Classes.Single(Function(c) c.Name = "Paladin")
        Assert.Same(Chevalier, Paladin.Parent)
        Assert.Same(Paladin, Chevalier.SubClasses.Single())
        ' CountParent is the depth below the root class: 0, 1 and 2.
        Assert.Equal({0, 1, 2}, {Guerrier.CountParent, Chevalier.CountParent, Paladin.CountParent})
        ' Parrying: Paladin has none of its own and takes Chevalier's, whose own wins over Guerrier's.
        Assert.Equal({500, 600, 600}, {Guerrier(5), Chevalier(5), Paladin(5)})
        ' GetTotalSkill sums the effective values, inherited ones included, of the skills in the
        ' list it is given.
        Assert.Equal(300 + 600 + 150, Paladin.GetTotalSkill(CSkill.GetSkills()))
        ' Totals go by skill ID (Magery is 25).
        Assert.Equal(400 + 300, Classes.Single(Function(c) c.Name = "Mage").GetTotalSkill(CSkill.GetSkills()))
        Guerrier.SetSkillValue(5, 550)
        ' At 550, Guerrier is still below Chevalier's own 600, so Chevalier and Paladin keep 600;
        ' 650 is above both and reaches them.
        Assert.Equal({550, 600, 600}, {Guerrier(5), Chevalier(5), Paladin(5)})
        Guerrier.SetSkillValue(5, 650)
        Assert.Equal({650, 650, 650}, {Guerrier(5), Chevalier(5), Paladin(5)})
        Guerrier.SetFaculte(10, 3)
        ' Chevalier's lower level 1 has no effect, because Guerrier now holds 3.
        Chevalier.SetFaculte(10, 1)
        Assert.Equal({3, 3, 3}, {Guerrier.GetFacultes(10), Chevalier.GetFacultes(10), Paladin.GetFacultes(10)})
        Chevalier.SetFaculte(20, 0)
        ' A level of 0 set on Chevalier reaches Paladin too.
        Assert.Equal({0, 0}, {Chevalier.GetFacultes(20), Paladin.GetFacultes(20)})
        Chevalier.Save("")
        ' Saving drops the row of a faculty at level 0 instead of storing 0.
        Assert.Equal("0", Sql("SELECT COUNT(*) FROM facclass WHERE classid = 3 AND facid = 20"))
        Assert.Equal("650 3", Sql("SELECT CONCAT((SELECT value FROM skillclass WHERE classuid = 3 AND skilluid = 5), ' ', (SELECT lvl FROM facclass WHERE classid = 3 AND facid = 10))"))
    End Sub
End Class
