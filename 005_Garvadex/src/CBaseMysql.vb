' Helpers for a MySQL server: joining strings, converting between dates and Unix seconds, doubling
' quotes, and listing or creating databases and tables. Each database method opens its own
' connection from a new CBaseClass, runs one statement and closes it, so the calls share no state
' and need no order.
Imports Microsoft.VisualBasic
Imports MySql.Data.MySqlClient

Public Class CBaseMysql

    ''' <summary>
    ''' Prefix of the forum's tables.
    ''' </summary>
    Public Const TABLE_PREFIX As String = "phpbb_"

    ''' <summary>
    ''' Puts separator between items and never at either end; an empty list gives "", and "," with
    ''' {"a","b"} gives "a,b".
    ''' </summary>
    Public Function Implode(ByVal separator As String, ByVal tb As ArrayList) As String
        Implode = ""
        Dim first As Boolean = True
        For Each a As String In tb
            If first Then
                Implode += a
                first = False
            Else
                Implode += separator & a
            End If
        Next
    End Function

    ''' <summary>
    ''' Converts through the decimal text, so only values up to 2147483647 fit into the returned
    ''' Integer.
    ''' </summary>
    Public Function UInt32ToInt(ByVal b As UInt32) As Integer
        UInt32ToInt = b.ToString
    End Function

    ''' <summary>
    ''' Turns each backslash-quote pair into two single quotes; other characters pass through
    ''' unchanged.
    ''' </summary>
    Public Function InitForDB(ByVal value As String) As String
        Return value.Replace("\'", "''")
    End Function

    ''' <summary>
    ''' Reads int as seconds after 1970-01-01 00:00:00, so 86400 gives 1970-01-02; zero returns the
    ''' default Date rather than the epoch.
    ''' </summary>
    Public Function IntToDate(ByVal int As Integer) As Date
        If int = 0 Then Return Nothing
        Dim dt As Date = Date.Parse("1970-01-01 00:00:00")
        dt = dt.AddSeconds(int)
        Return dt
    End Function

    ''' <summary>
    ''' Works the other way from IntToDate; the Double of seconds is rounded into the Integer
    ''' result, so 1970-01-01 00:01:00.4 gives 60.
    ''' </summary>
    Public Function DateToInt(ByVal dt As Date) As Integer
        Dim ref As Date = Date.Parse("1970-01-01 00:00:00")
        Dim Total As Double = dt.Subtract(ref).TotalSeconds()
        Return Total
    End Function

    Public Function ShowTables(ByVal databasename As String) As ArrayList

        Dim Cnx As New CBaseClass
        ShowTables = New ArrayList
        ' Backticks inside the name are doubled so that the whole name stays one quoted
        ' identifier.
        Dim cmd As New MySqlCommand("show tables from `" & Replace(databasename, "`", "``") & "`;")
        cmd.Connection = Cnx.CnMySQL
        cmd.Connection.Open()

        Dim rd As MySqlDataReader = cmd.ExecuteReader

        While rd.Read
            ShowTables.Add(CType(rd(0), String))
        End While

        cmd.Connection.Close()
    End Function

    Public Function ShowDatabases() As ArrayList

        Dim Cnx As New CBaseClass
        ShowDatabases = New ArrayList
        Dim cmd As New MySqlCommand("show databases;")
        cmd.Connection = Cnx.CnMySQL
        cmd.Connection.Open()

        Dim rd As MySqlDataReader = cmd.ExecuteReader

        While rd.Read
            ShowDatabases.Add(CType(rd(0), String))
        End While

        cmd.Connection.Close()

    End Function

    Public Function DataBaseExist(ByVal databasename As String) As Boolean
        Dim tb As ArrayList = ShowDatabases()
        For Each a As String In tb
            ' Both sides are lowered, so the match ignores letter case; the full database list is
            ' fetched again on each call.
            If a.ToLower = databasename.ToLower Then Return True
        Next
        Return False
    End Function

    Public Sub CreateDatabase(ByVal databasename As String)

        Dim Cnx As New CBaseClass
        Dim cmd As New MySqlCommand("create database `" & Replace(databasename, "`", "``") & "`;")
        cmd.Connection = Cnx.CnMySQL
        cmd.Connection.Open()

        cmd.ExecuteNonQuery()
        cmd.Connection.Close()

    End Sub

End Class
