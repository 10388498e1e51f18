' Edits records of the CFacultes type and exports them as HTML. A combo lists the records and is
' rebuilt by ReloadFacList after each save. Picking an entry calls LoadFacultes, which copies the
' record into the text boxes and keeps it in xFac. Saving writes the boxes back into xFac, calls
' Save, reloads the list and reselects the entry by ID. The xIsLoading flag stops selection events
' raised during construction from loading a record.
Imports Garvadex.MySQL
Public Class frmFacultes
    ''' <summary>
    ''' True from the start of each constructor until the end of InitForm, so SelectedIndexChanged
    ''' events raised while the combos are bound do not load a record.
    ''' </summary>
    Private xIsLoading As Boolean

#Region "Encapsulation variables"
    ''' <summary>
    ''' Record being edited, set only by LoadFacultes; cmdSave_Click writes the text boxes into it
    ''' and creates a new one if nothing was loaded.
    ''' </summary>
    Private xFac As Facultes.CFacultes
#End Region


    ''' <summary>
    ''' Fetches every record on each call; with chkViewAll unchecked only records whose Enabled is
    ''' True are bound, so five records with two disabled show three entries.
    ''' </summary>
    Private Sub ReloadFacList()
        Dim myArray() As Facultes.CFacultes
        myArray = Facultes.CFacultes.GetFacultes()
        If chkViewAll.Checked Then
            cboFacultes.DataSource = myArray
        Else
            cboFacultes.DataSource = Array.FindAll(myArray, Function(F As Facultes.CFacultes) F.Enabled)
        End If

    End Sub
    Private Sub chkViewAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkViewAll.CheckedChanged
        ReloadFacList()
    End Sub
    ''' <summary>
    ''' Display and value members are set before ReloadFacList binds the list, so later
    ''' SelectedValue assignments match records by ID.
    ''' </summary>
    Private Sub InitForm()
        Me.cboFacultesGrp.DataSource = Facultes.CFacultes_grp.GetFacultes_Grp()
        Me.cboFacultesGrp.DisplayMember = "GroupName"
        Me.cboFacultesGrp.ValueMember = "GroupID"
        Me.cboFacultes.DisplayMember = "Name"
        Me.cboFacultes.ValueMember = "ID"
        ReloadFacList()

        ' Clears the first item that binding selects, so the form opens with no record loaded.
        cboFacultes.SelectedItem = Nothing
        xIsLoading = False
    End Sub
    Public Sub LoadFacultes(ByVal obj As Facultes.CFacultes)
        xFac = obj
        ' The ID box can be edited only for a record that does not exist yet; an existing record
        ' keeps its ID.
        If obj.FacExist Then
            txtID.Text = obj.ID
            txtID.ReadOnly = True
        Else
            txtID.Text = ""
            txtID.ReadOnly = False
        End If
        txtDesc.Text = obj.Desc
        txtNiveau.Text = obj.MaxLvl
        txtAdvRate.Text = obj.AdvRate
        txtPrice.Text = obj.Value
        txtNom.Text = obj.Name
        txtlvlScripted.Text = obj.MaxLvlScripted
        cboFacultesGrp.SelectedValue = obj.GroupId
    End Sub


    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        LoadFacultes(New Facultes.CFacultes)
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        ' The ID is kept before saving so the rebuilt list can be reselected by it; CInt throws if
        ' this box or any other numeric box is empty or not a number.
        Dim xSavedIndex As Integer = CInt(txtID.Text)
        If xFac Is Nothing Then xFac = New Facultes.CFacultes
        xFac.ID = CInt(txtID.Text)
        xFac.AdvRate = CSng(txtAdvRate.Text)
        xFac.Desc = txtDesc.Text
        xFac.Name = txtNom.Text
        xFac.Value = CInt(txtPrice.Text)
        xFac.AdvRate = CSng(txtAdvRate.Text)
        xFac.MaxLvl = CInt(txtNiveau.Text)
        xFac.MaxLvlScripted = CInt(txtlvlScripted.Text)
        xFac.GroupId = CInt(cboFacultesGrp.SelectedValue)
        xFac.Desc = txtDesc.Text
        xFac.Save()
        ReloadFacList()
        ' xIsLoading is False by now, so this selection raises SelectedIndexChanged and reloads
        ' the saved record into the fields.
        Me.cboFacultes.SelectedValue = xSavedIndex
    End Sub

    Private Sub cboFacultes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFacultes.SelectedIndexChanged
        ' Ignores a cleared selection and any change raised while the form is still being built.
        If Me.cboFacultes.SelectedItem IsNot Nothing AndAlso Not xIsLoading Then
            LoadFacultes(CType(Me.cboFacultes.SelectedItem, Facultes.CFacultes))
        End If
    End Sub

    ''' <summary>
    ''' Shared by the five numeric boxes: keypad and top-row digits, comma, Delete and Backspace
    ''' pass; SuppressKeyPress drops every other key so its character is never typed.
    ''' </summary>
    Private Sub txtPrice_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPrice.KeyDown, txtAdvRate.KeyDown, txtlvlScripted.KeyDown, txtNiveau.KeyDown, txtID.KeyDown
        Select Case e.KeyCode
            Case Keys.NumPad0 To Keys.NumPad9, Keys.D0 To Keys.D9, Keys.Oemcomma, Keys.Delete, Keys.Back
                Exit Sub
            Case Else
                e.Handled = False
                e.SuppressKeyPress = True
                Exit Sub
        End Select

    End Sub

    Public Sub New()
        MyBase.New()
        ' Set before InitializeComponent so that no selection event raised during setup loads a
        ' record.
        xIsLoading = True
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        InitForm()


        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Sub New(ByVal FacID As Integer)
        MyBase.New()
        xIsLoading = True
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        InitForm()
        ' Runs after InitForm has cleared xIsLoading, so the selection change loads the record
        ' with this ID into the fields.
        Me.cboFacultes.SelectedValue = FacID
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub BindingNavigatorAddNewItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BindingNavigatorAddNewItem.Click
        LoadFacultes(New Facultes.CFacultes)
    End Sub

    ''' <summary>
    ''' FreeFile supplies an unused file number and Output mode overwrites the file. Every group
    ''' gets a heading and a table, and the full record list is scanned once per group, so records
    ''' whose GroupId matches no group are never written.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPrint.Click
        Dim xFicHTML As Integer
        Dim xFacultes() As Facultes.CFacultes = Facultes.CFacultes.GetFacultes
        Dim xFacGroups() As Facultes.CFacultes_grp = Facultes.CFacultes_grp.GetFacultes_Grp
        xFicHTML = FreeFile()
        FileOpen(xFicHTML, "C:\Facultes.html", OpenMode.Output)

        PrintLine(xFicHTML, "<html>")
        PrintLine(xFicHTML, "<head>")
        PrintLine(xFicHTML, "</head>")
        PrintLine(xFicHTML, "<body>")
        For Each xFacGroup As Facultes.CFacultes_grp In xFacGroups
            PrintLine(xFicHTML, "<h2>" & xFacGroup.GroupName & "</h2>")
            PrintLine(xFicHTML, "<table border=1 cellspacing=0 width=""100%"" style=""font-size: 8pt"">")
            PrintLine(xFicHTML, "<th>")
            PrintLine(xFicHTML, "<td>ID #</td>")
            PrintLine(xFicHTML, "<td>Name</td>")
            PrintLine(xFicHTML, "<td>Desc</td>")
            PrintLine(xFicHTML, "</th>")
            For Each xFacultes_data As Facultes.CFacultes In xFacultes
                If xFacultes_data.GroupId = xFacGroup.GroupID Then
                    PrintLine(xFicHTML, "<tr>")
                    PrintLine(xFicHTML, "<td>" & xFacultes_data.ID & "</td>")
                    PrintLine(xFicHTML, "<td>" & xFacultes_data.Name & "</td>")
                    PrintLine(xFicHTML, "<td>" & xFacultes_data.Desc & "</td>")
                    PrintLine(xFicHTML, "</tr>")
                End If
            Next
            PrintLine(xFicHTML, "</table>")
        Next
        PrintLine(xFicHTML, "</body>")
        PrintLine(xFicHTML, "</html>")
        FileClose(xFicHTML)
    End Sub
End Class
