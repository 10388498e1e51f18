' Represents one item category with its subsection list and saves it to the craft_categories table
' under a given skill, keeping the database key in ID.
Imports MySql.Data.MySqlClient

Public Class CItemCategory

    Private xID As Integer = 0
    Public Property ID() As Integer
        Get
            Return xID
        End Get
        Set(ByVal value As Integer)
            xID = value
        End Set
    End Property

    Public Subsections As New ArrayList
    Public Name As String
    Public UpperName As String

    Public Sub New(ByVal xName As String)
        Name = xName
        ' UpperName is the key that CItemGroup.Add compares against, so categories whose names
        ' differ only in letter case are matched as the same category.
        UpperName = xName.ToUpper
    End Sub

    Public Sub Save(ByVal cn As MySqlConnection, ByVal Skill As String)
        ' ID stays 0 until the first save, so only that first call inserts a row and later calls
        ' do nothing.
        If Me.ID = 0 Then
            Dim cm As MySqlCommand

            Dim tmp As New CBaseClass
            cm = New MySqlCommand
            cm.Connection = cn
            cm.CommandText = "INSERT INTO craft_categories (name, skill) VALUES (?name, ?skill);"
            cm.Parameters.Add("?name", Me.Name)
            cm.Parameters.Add("?skill", Skill)
            cm.ExecuteNonQuery()
            cm.Parameters.Clear()
            ' The new id is read back with LAST_INSERT_ID(), which gives the id generated
            ' by the insert just made on this connection.
            cm.CommandText = "SELECT LAST_INSERT_ID();"
            xID = cm.ExecuteScalar()
            cm.Dispose()
        End If
    End Sub
End Class
