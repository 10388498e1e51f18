''' <summary>
''' Lets the user pick one enabled CFacultes from a supplied array and set its level on the given
''' CClass. The constructor filters the array and binds it to the combo box. Selecting an entry caps
''' the level box at the entry's MaxLvl and loads the current level from xCl. OK writes the chosen
''' level back through SetFaculte and closes with DialogResult.OK, while Cancel closes without
''' writing. The label and View button open frmFacultes for the current selection.
''' </summary>
Public Class FrmChooseFac
    ''' <summary>
    ''' Class object whose levels are read on selection and written on OK; assigned once in the
    ''' constructor.
    ''' </summary>
    Dim xCl As Garvadex.MySQL.CClass

    Private Sub cboFacultes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboFacultes.SelectedIndexChanged
        If Me.cboFacultes.SelectedItem IsNot Nothing Then
            Dim xF As Garvadex.MySQL.Facultes.CFacultes = DirectCast(Me.cboFacultes.SelectedItem, Garvadex.MySQL.Facultes.CFacultes)
            ' Maximum is set before Value, because a NumericUpDown throws when Value exceeds
            ' Maximum.
            Me.nbNiveau.Maximum = xF.MaxLvl
            Me.nbNiveau.Value = Me.xCl.GetFacultes(xF.ID)
        End If
    End Sub


    Public Sub New(ByVal xfacultes() As Garvadex.MySQL.Facultes.CFacultes, ByVal cl As Garvadex.MySQL.CClass)


        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        xCl = cl

        ' xCl is assigned before binding because binding can raise SelectedIndexChanged, which
        ' calls xCl.GetFacultes. If no entry is enabled, the list is empty and OK writes nothing.
        Me.cboFacultes.DataSource = Array.FindAll(Of Garvadex.MySQL.Facultes.CFacultes)(xfacultes, AddressOf IsFaculteEnabled)
        Me.cboFacultes.DisplayMember = "Name"
        Me.cboFacultes.ValueMember = "ID"


    End Sub


    Private Shared Function IsFaculteEnabled(ByVal F As Garvadex.MySQL.Facultes.CFacultes) As Boolean
        Return F.Enabled
    End Function


    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim xFac As Garvadex.MySQL.Facultes.CFacultes = DirectCast(Me.cboFacultes.SelectedItem, Garvadex.MySQL.Facultes.CFacultes)
        If xFac IsNot Nothing Then
            ' CInt rounds the decimal level, which the box already keeps within MaxLvl.
            xCl.SetFaculte(xFac.ID, CInt(Me.nbNiveau.Value))
        End If


        Me.DialogResult = Windows.Forms.DialogResult.OK

        Me.Close()

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub lblFaculte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblFaculte.Click
        Dim frmNF As New frmFacultes
        If Me.cboFacultes.SelectedItem IsNot Nothing Then
            ' With no selection the form still opens, but no entry is loaded.
            frmNF.LoadFacultes(DirectCast(Me.cboFacultes.SelectedItem, Garvadex.MySQL.Facultes.CFacultes))
        End If
        frmNF.ShowDialog()
        frmNF.Dispose()
    End Sub


    Private Sub cmdView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdView.Click
        If Me.cboFacultes.SelectedItem IsNot Nothing Then
            ' SelectedValue is the entry's ID because ValueMember is "ID".
            Dim frmNF As New frmFacultes(CInt(cboFacultes.SelectedValue))
            frmNF.ShowDialog()
            frmNF.Dispose()
        End If
    End Sub


    Private Sub cmdMax_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMax.Click
        If cboFacultes.SelectedItem IsNot Nothing Then
            Dim xF As Garvadex.MySQL.Facultes.CFacultes = CType(cboFacultes.SelectedItem, Garvadex.MySQL.Facultes.CFacultes)
            Me.nbNiveau.Value = xF.MaxLvl
        End If
    End Sub
End Class
