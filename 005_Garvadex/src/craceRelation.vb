' Stores relations between two race ids, each with a numeric value and a text description, in
' RacesRelations. SetRelation acts as an upsert: it counts rows for the ordered pair, then runs
' either an UPDATE or an INSERT on the same command, reusing the pair's parameters. GetRelations
' returns every row whose first id matches, so (A, B) and (B, A) are separate entries.
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Data.SqlClient

Public Class CRaceRelation

    Private xcraceid1 As String

    Public Property craceid1() As String
        Get
            Return xcraceid1
        End Get
        Set(ByVal Value As String)
            xcraceid1 = Value
        End Set
    End Property

    Private xcraceid2 As String

    Public Property craceid2() As String
        Get
            Return xcraceid2
        End Get
        Set(ByVal Value As String)
            xcraceid2 = Value
        End Set
    End Property

    Private xnvalue As Integer

    ''' <summary>
    ''' Exposed as String over an Integer field, so reading converts the number to text and setting
    ''' converts the text back to an Integer.
    ''' </summary>
    Public Property nvalue() As String
        Get
            Return xnvalue
        End Get
        Set(ByVal Value As String)
            xnvalue = Value
        End Set
    End Property

    Private xtrelation As String

    Public Property trelation() As String
        Get
            Return xtrelation
        End Get
        Set(ByVal Value As String)
            xtrelation = Value
        End Set
    End Property

    Public Shared Sub SetRelation(ByVal raceid1 As String, ByVal raceid2 As String, ByVal nvalue As Integer, ByVal desc As String)
        Dim cnBase As CBaseClass = New CBaseClass()
        Dim cmdSql As SqlCommand = New SqlCommand()
        cmdSql.Connection = cnBase.CnGarvadex
        ' The pair is ordered: (A, B) is counted apart from (B, A), and rtrim lets padded stored
        ' ids match unpadded arguments.
        cmdSql.CommandText = "SELECT COUNT(*) FROM [RacesRelations] WHERE rtrim(craceid1) = @craceid1 AND rtrim(craceid2) = @craceid2"
        cmdSql.Parameters.AddWithValue("@craceid1", raceid1)
        cmdSql.Parameters.AddWithValue("@craceid2", raceid2)
        cmdSql.Connection.Open()
        Try
            ' COUNT(*) comes back from ExecuteScalar as an Object and is converted to Integer
            ' here.
            Dim ncount As Integer = cmdSql.ExecuteScalar
            If (ncount > 0) Then
                cmdSql.CommandText = "UPDATE RacesRelations SET nvalue = @nvalue, trelation = @trelation WHERE rtrim(craceid1) = @craceid1 AND rtrim(craceid2) = @craceid2"
            Else
                cmdSql.CommandText = "INSERT INTO RacesRelations (craceid1, craceid2, nvalue, trelation) VALUES (@craceid1, @craceid2, @nvalue, @trelation)"
            End If
            ' Added after the count query, which does not use them; @craceid1 and @craceid2 stay
            ' on the command and are used again by the UPDATE or INSERT.
            cmdSql.Parameters.AddWithValue("@nvalue", nvalue)
            cmdSql.Parameters.AddWithValue("@trelation", desc)
            cmdSql.ExecuteNonQuery()
        Finally
            cmdSql.Connection.Close()
        End Try
    End Sub

    Public Shared Function GetRelations(ByVal raceid As String) As CRaceRelation()
        Dim cnBase As CBaseClass = New CBaseClass()
        ' Starts as an empty array, so a race with no relations yields a zero-length array, not
        ' Nothing as GetLangs does.
        Dim rl() As CRaceRelation = {}
        Dim cmdSql As SqlCommand = New SqlCommand()
        ' Both ids are right-trimmed in the SELECT, so the returned ids carry no trailing padding.
        cmdSql.CommandText = "SELECT rtrim(craceid1), rtrim(craceid2), nvalue, trelation FROM RacesRelations WHERE rtrim(craceid1) = @craceid"
        cmdSql.Parameters.AddWithValue("@craceid", raceid)
        cmdSql.Connection = cnBase.CnGarvadex
        cmdSql.Connection.Open()
        Dim ardr As SqlDataReader = cmdSql.ExecuteReader()
        While ardr.Read()
            Dim r As CRaceRelation = New CRaceRelation()
            r.craceid1 = ardr(0)
            r.craceid2 = ardr(1)
            r.nvalue = ardr(2)
            r.trelation = ardr(3)
            ' Adds one slot per row; the new slot is the last index.
            ReDim Preserve rl(rl.Length)
            rl(rl.Length - 1) = r
        End While
        ardr.Close()
        cmdSql.Connection.Close()
        Return rl
    End Function
End Class
