' Represents a crafting subsection that holds its item defs, inserts itself once into
' craft_subcategory under a category id, and records crafted items in craft_items against its own
' id.
Imports MySql.Data.MySqlClient

Namespace Scripts
	Public Class CItemSubsection
		Public ID As Integer = 0
		Public Name As String
		Public UpperName As String
		Public Items As New List(Of CItemDef)
		''' <summary>
		''' Name keeps the original spelling for storage; UpperName is the key CItemGroup.Add
		''' compares.
		''' </summary>
		Public Sub New(ByVal xName As String)
			MyBase.New()
			Name = xName
			UpperName = xName.ToUpper
		End Sub

		Public Sub Save(ByVal Cn As MySqlConnection, ByVal CatId As Integer)
			' Zero means unsaved; a saved subsection skips the insert.
			If ID = 0 Then
				Dim cmd As New MySqlCommand
				cmd.Connection = Cn
				cmd.CommandText = "INSERT INTO craft_subcategory (catid, name) VALUES (?catid, ?name)"
				cmd.Parameters.AddWithValue("?catid", CatId)
				cmd.Parameters.AddWithValue("?name", Name)
				cmd.ExecuteNonQuery()
				cmd.Parameters.Clear()
				' The new row id is read back as this connection's last inserted id.
				cmd.CommandText = "SELECT LAST_INSERT_ID()"
				ID = CType(cmd.ExecuteScalar, Integer)
				cmd.Dispose()
			End If
		End Sub

		''' <summary>
		''' Save must run first: the row is linked to the current ID, which is still 0 before then.
		''' </summary>
		Public Sub AddItem(ByVal itemname As String, ByVal itemdefname As String, ByVal skill As String, ByVal skillValue As Integer, ByVal cn As MySqlConnection)
			Dim cmd As New MySqlCommand
			cmd.Connection = cn
			cmd.CommandText = "INSERT INTO craft_items (craft_subcategory, itemname, itemdefname, skill, skillvalue) VALUES (" & ID & ", ?itemname, ?itemdefname, ?skill, ?skillvalue);"
			cmd.Parameters.AddWithValue("?itemname", itemname)
			cmd.Parameters.AddWithValue("?itemdefname", itemdefname)
			cmd.Parameters.AddWithValue("?skill", skill)
			cmd.Parameters.AddWithValue("?skillvalue", skillValue)
			cmd.ExecuteNonQuery()
			cmd.Dispose()
		End Sub
	End Class
End Namespace
