Imports MySql.Data.MySqlClient

Public Class CItemSubsection
    Public ID As Integer = 0
    Public Name As String
    Public UpperName As String
    Public Items As New ArrayList

    Public Sub New(ByVal xName As String)
        Name = xName
        UpperName = xName.ToUpper
    End Sub

    Public Sub Save(ByVal Cn As MySqlConnection, ByVal CatId As Integer)
        ' ID 0 means unsaved. Save this before AddItem, which writes Me.ID as the parent key.
        If Me.ID = 0 Then
            Dim cm As New MySqlCommand
            cm.Connection = Cn
            cm.CommandText = "INSERT INTO craft_subcategory (catid, name) VALUES (?catid, ?name)"
            cm.Parameters.Add("?catid", CatId)
            cm.Parameters.Add("?name", Me.Name)
            cm.ExecuteNonQuery()
            cm.Parameters.Clear()

            ' The id is taken as the table's highest id right after the insert.
            cm.CommandText = "SELECT MAX(id) FROM craft_subcategory"
            Me.ID = cm.ExecuteScalar
            cm.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Inserts on every call. Adding the same item twice stores two rows.
    ''' </summary>
    Public Sub AddItem(ByVal itemname As String, ByVal itemdefname As String, ByVal cn As MySqlConnection)
        Dim cm As New MySqlCommand
        cm.Connection = cn
        cm.CommandText = "INSERT INTO craft_items (craft_subcategory, itemname, itemdefname) VALUES (?subcat, ?itemname, ?itemdefname);"
        cm.Parameters.Add("?subcat", Me.ID)
        cm.Parameters.Add("?itemname", itemname)
        cm.Parameters.Add("?itemdefname", itemdefname)
        cm.ExecuteNonQuery()
        cm.Dispose()
    End Sub
End Class
