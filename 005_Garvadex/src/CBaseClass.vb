Imports System.Configuration
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient

''' <summary>
''' The shard's two databases: the website's SQL Server (connection string "Garvadex") and the
''' MySQL server of the classes, crafts and forum (connection string "GarvadexMySQL"), both read
''' from the host program's configuration. Each connection is made once per instance, so callers
''' open and close the same object.
''' </summary>
Public Class CBaseClass
    Private xCnGarvadex As SqlConnection
    Private xCnMySQL As MySqlConnection

    Public ReadOnly Property CnGarvadex() As SqlConnection
        Get
            If xCnGarvadex Is Nothing Then xCnGarvadex = New SqlConnection(GetConnectionString("Garvadex"))
            Return xCnGarvadex
        End Get
    End Property

    Public ReadOnly Property CnMySQL() As MySqlConnection
        Get
            If xCnMySQL Is Nothing Then xCnMySQL = New MySqlConnection(GetConnectionString("GarvadexMySQL"))
            Return xCnMySQL
        End Get
    End Property

    Private Shared Function GetConnectionString(ByVal name As String) As String
        Dim setting As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(name)
        If setting Is Nothing Then Return ""
        Return setting.ConnectionString
    End Function

    Public Shared Function ASCII2Unicode(ByVal str As String) As String
        Return Common.ASCII2Unicode(str)
    End Function

    Public Shared Function UnicodeToSphereString(ByVal str As String) As String
        Return Common.UnicodeToSphereString(str)
    End Function
End Class
