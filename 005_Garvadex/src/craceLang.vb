' Manages RacesLang rows, each holding a word (cmot) and its definition (cdef) for one race id,
' with cdefid as the row key. InsertLang and DeleteLang each open a CBaseClass connection for a
' single statement, while GetLangs reads every entry of one race into CRaceLang objects.
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web.HttpContext

Public Class CRaceLang

    ''' <summary>
    ''' Row key read back by GetLangs and matched by DeleteLang.
    ''' </summary>
    Private xcdefid As Integer

    Public Property cdefid() As Integer
        Get
            Return xcdefid
        End Get
        Set(ByVal value As Integer)
            xcdefid = value
        End Set
    End Property

    Private xcraceid As String

    Public Property craceid() As String
        Get
            Return xcraceid
        End Get
        Set(ByVal Value As String)
            xcraceid = Value
        End Set
    End Property

    Private xcmot As String

    Public Property cmot() As String
        Get
            Return xcmot
        End Get
        Set(ByVal Value As String)
            xcmot = Value
        End Set
    End Property

    Private xcdef As String

    Public Property cdef() As String
        Get
            Return xcdef
        End Get
        Set(ByVal Value As String)
            xcdef = Value
        End Set
    End Property

    Public Shared Sub InsertLang(ByVal raceid As String, ByVal mot As String, ByVal def As String)
        Dim cnBase As CBaseClass = New CBaseClass()
        Dim cmdSql As SqlCommand = New SqlCommand()
        cmdSql.CommandText = "INSERT INTO RacesLang (craceid, cmot, cdef) VALUES (@craceid, @cmot, @cdef)"
        cmdSql.Parameters.AddWithValue("@craceid", raceid)
        cmdSql.Parameters.AddWithValue("@cmot", mot)
        cmdSql.Parameters.AddWithValue("@cdef", def)
        cmdSql.Connection = cnBase.CnGarvadex
        cmdSql.Connection.Open()
        ' The Finally block closes the connection even if the insert fails.
        Try
            cmdSql.ExecuteNonQuery()
        Finally
            cmdSql.Connection.Close()
        End Try
    End Sub

    Public Shared Sub DeleteLang(ByVal cdefid As Integer)
        Dim cnBase As CBaseClass = New CBaseClass()
        Dim cmdSql As SqlCommand = New SqlCommand()
        cmdSql.CommandText = "DELETE RacesLang WHERE cdefid = " & cdefid
        cmdSql.Connection = cnBase.CnGarvadex
        cmdSql.Connection.Open()
        cmdSql.ExecuteNonQuery()
        cmdSql.Connection.Close()
    End Sub

    Public Shared Function GetLangs(ByVal craceid As String) As CRaceLang()
        Dim cnBase As CBaseClass = New CBaseClass()
        Dim rl() As CRaceLang = Nothing
        Dim cmdSql As SqlCommand = New SqlCommand()
        ' rtrim on the column lets stored ids with trailing spaces still match an argument without
        ' them.
        cmdSql.CommandText = "SELECT cdefid, cmot, cdef FROM RacesLang WHERE rtrim(craceid) = @craceid"
        cmdSql.Parameters.AddWithValue("@craceid", craceid)
        cmdSql.Connection = cnBase.CnGarvadex
        cmdSql.Connection.Open()
        Dim ardr As SqlDataReader = Nothing
        Try
            ardr = cmdSql.ExecuteReader()
            While ardr.Read()
                Dim r As CRaceLang = New CRaceLang()
                r.cdefid = ardr(0)
                r.cmot = ardr(1)
                r.cdef = ardr(2)
                ' Taken from the argument rather than a column, so it holds the caller's string as
                ' passed.
                r.craceid = craceid
                ' rl starts as Nothing, so no rows returns Nothing rather than an empty array; on
                ' the first row the new upper bound is 0 (one slot), and after that each ReDim
                ' adds one slot.
                ReDim Preserve rl(If(rl Is Nothing, 0, rl.Length))
                rl(rl.Length - 1) = r
            End While
        Finally
            If ardr IsNot Nothing Then ardr.Close()
            cmdSql.Connection.Close()
        End Try
        Return rl
    End Function

End Class
