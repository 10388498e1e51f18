' Represents a crafting category that groups subsections and writes itself once to the
' craft_categories table through a MySQL connection, keeping the new row id.
Imports MySql.Data.MySqlClient

Namespace Scripts
	Public Class CItemCategory
		Private xID As Integer = 0
		Public Subsections As New List(Of CItemSubsection)
		Public Name As String
		Public UpperName As String
		Public Property ID() As Integer
			Get
				Return xID
			End Get
			Set(ByVal Value As Integer)
				xID = Value
			End Set
		End Property

		Public Sub New(ByVal xName As String)
			MyBase.New()
			Name = xName
			' UpperName caches the upper-cased name so grouping code can match categories
			' case-insensitively.
			UpperName = xName.ToUpper
		End Sub

		Public Sub Save(ByVal cn As MySqlConnection, ByVal Skill As String)
			' An ID of 0 means not yet saved; once an id is set, later calls do nothing.
			If ID = 0 Then
				Dim cmd As New MySqlCommand
				cmd.Connection = cn
				cmd.CommandText = "INSERT INTO craft_categories (name, skill) VALUES (?name, ?skill);"
				cmd.Parameters.AddWithValue("?name", Name)
				cmd.Parameters.AddWithValue("?skill", Skill)
				cmd.ExecuteNonQuery()
				cmd.Parameters.Clear()
				' The new row id is read back as the last id inserted on this connection.
				cmd.CommandText = "SELECT LAST_INSERT_ID();"
				xID = CType(cmd.ExecuteScalar, Integer)
				cmd.Dispose()
			End If
		End Sub
	End Class
End Namespace
