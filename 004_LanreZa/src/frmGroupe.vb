' Shows a group table from a shared DataSet in the grid and writes the user's edits back to MySQL
' when the form closes. The constructor binds the grid to the DataSet it receives, so grid edits
' are held as row states in that table. On closing, added, modified and deleted rows go, in that
' order, to separate parameterized INSERT, UPDATE and DELETE commands on one connection. The table
' then accepts its changes.
Imports System.Windows.Forms
Imports MySql.Data.MySqlClient

Public Class frmGroupe
    Public daFacultesGroup As MySqlDataAdapter
    Public DataSetFacultesGroup As DataSet

    Private Sub frmGroupe_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' GetChanges returns Nothing when no row is added, modified or deleted, so closing without
        ' edits never opens a connection.
        If (DataSetFacultesGroup.Tables("facultes_grp").GetChanges IsNot Nothing) Then
            Dim aCBaseClass As New Garvadex.CBaseClass
            aCBaseClass.CnMySQL.Open()
            Try
            Dim UpdateCommande As MySqlCommand
            UpdateCommande = New MySqlCommand("UPDATE facultes_grp SET groupname = ?groupname WHERE groupid = ?groupid", aCBaseClass.CnMySQL)
            ' The empty and zero values only create the parameters; each loop sets Value before
            ' executing.
            UpdateCommande.Parameters.AddWithValue("?groupname", "")
            UpdateCommande.Parameters.AddWithValue("?groupid", 0)
            Dim InsertCommande As MySqlCommand
            InsertCommande = New MySqlCommand("INSERT INTO facultes_grp (groupname) VALUES (?groupname)", aCBaseClass.CnMySQL)
            InsertCommande.Parameters.AddWithValue("?groupname", "")
            Dim DeleteCommande As MySqlCommand
            DeleteCommande = New MySqlCommand("DELETE FROM facultes_grp WHERE groupid = ?groupid", aCBaseClass.CnMySQL)
            DeleteCommande.Parameters.AddWithValue("?groupid", 0)
            If (DataSetFacultesGroup.Tables("facultes_grp").GetChanges(DataRowState.Added) IsNot Nothing) Then
                Dim dr As DataRow
                For Each dr In DataSetFacultesGroup.Tables("facultes_grp").GetChanges(DataRowState.Added).Rows
                    ' Reads the name by column position, not by name, so reordering the table's
                    ' columns changes what is inserted; groupid is left to the database.
                    InsertCommande.Parameters("?groupname").Value = dr(1)
                    InsertCommande.ExecuteNonQuery()
                Next
            End If
            If (DataSetFacultesGroup.Tables("facultes_grp").GetChanges(DataRowState.Modified) IsNot Nothing) Then
                Dim dr As DataRow
                For Each dr In DataSetFacultesGroup.Tables("facultes_grp").GetChanges(DataRowState.Modified).Rows
                    UpdateCommande.Parameters("?groupname").Value = dr("groupname")
                    UpdateCommande.Parameters("?groupid").Value = dr("groupid")
                    UpdateCommande.ExecuteNonQuery()
                Next
            End If
            If (DataSetFacultesGroup.Tables("facultes_grp").GetChanges(DataRowState.Deleted) IsNot Nothing) Then
                Dim dr As DataRow
                For Each dr In DataSetFacultesGroup.Tables("facultes_grp").GetChanges(DataRowState.Deleted).Rows
                    ' A deleted row throws on reading its current version, so the original groupid
                    ' is used.
                    DeleteCommande.Parameters("?groupid").Value = dr("groupid", DataRowVersion.Original)
                    DeleteCommande.ExecuteNonQuery()
                Next
            End If
            Finally
                ' The connection closes even if a command throws. The exception still propagates,
                ' so AcceptChanges below is skipped and the edits stay pending.
                aCBaseClass.CnMySQL.Close()
            End Try
            ' Runs only after every command succeeds. It marks rows unchanged and removes deleted
            ' rows, so a later close does not resend them.
            DataSetFacultesGroup.Tables("facultes_grp").AcceptChanges()
        End If
    End Sub

    Public Sub New(ByVal da As MySqlDataAdapter, ByVal ds As DataSet)
        ' Cet appel est requis par le concepteur.
        InitializeComponent()
        daFacultesGroup = da
        DataSetFacultesGroup = ds

        ' With exactly one table, the first table is bound whatever its name; otherwise the table
        ' is looked up by name.
        If DataSetFacultesGroup.Tables.Count = 1 Then
            dgGroupe.DataSource = DataSetFacultesGroup.Tables(0)
        Else
            dgGroupe.DataSource = DataSetFacultesGroup.Tables("facultes_grp")
        End If
    End Sub

    Private Sub frmGroupe_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
