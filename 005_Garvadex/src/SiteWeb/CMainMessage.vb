' Loads and saves home-page messages in the MainMessage table, one instance per row. Setters clear
' IsSaved only when a value actually changes, and rows are turned into objects by GetFromDataRow,
' which leaves them marked saved. A cmsgid of 0 marks a message not yet stored: Save inserts it
' and takes the new identity, otherwise it updates the row with that id. GetLastest returns the
' newest enabled message, GetMessage one by id, and GetMessages every row.
Option Explicit On
Imports System.Data.SqlClient

Namespace SiteWeb
Public Class CMainMessage
    ''' <summary>
    ''' cmsgid is not listed, because the table assigns it; Save reads the new value back through
    ''' SCOPE_IDENTITY.
    ''' </summary>
    Private Const SQL_INSERT As String = "INSERT INTO MainMessage (csubject, ddateposted, ddateupdated, cnickname_posted, cnickname_updated, ctext, bdisabled) " & _
                                         "VALUES (@csubject, @ddateposted, @ddateupdated, @cnickname_posted, @cnickname_updated, @ctext, @bdisabled)"
    Private Const SQL_UPDATE As String = "UPDATE MainMessage SET " & _
                                         "csubject = @csubject, ddateposted = @ddateposted, ddateupdated = @ddateupdated, cnickname_posted = @cnickname_posted, " & _
                                         "cnickname_updated = @cnickname_updated, ctext = @ctext, bdisabled = @bdisabled " & _
                                         "WHERE cmsgid = @cmsgid"
    Private Const SQL_SELECT As String = "SELECT cmsgid, csubject, ddateposted, ddateupdated, cnickname_posted, cnickname_updated, ctext, bdisabled " & _
                                         "FROM MainMessage"

    ''' <summary>
    ''' False by default, so a new object counts as unsaved until Save succeeds.
    ''' </summary>
    Private xIsSaved As Boolean = False

    Private xcmsgid As Integer = 0
    Private xcsubject As String = ""
    ''' <summary>
    ''' A new message is dated when the object is created, not when it is saved.
    ''' </summary>
    Private xddateposted As DateTime = DateTime.Now
    ''' <summary>
    ''' Nothing here is DateTime.MinValue; Save writes that value as NULL, meaning no update date.
    ''' </summary>
    Private xddateupdated As DateTime = Nothing
    Private xcnickname_posted As String = ""
    Private xcnickname_updated As String = ""
    Private xctext As String = ""
    Private xbdisabled As Boolean = False

    Public ReadOnly Property IsNew() As Boolean
        Get
            ' Any id above 0 is an existing row; 0 or below sends Save down the insert path.
            If xcmsgid > 0 Then Return False
            Return True
        End Get
    End Property

    Public ReadOnly Property IsSaved() As Boolean
        Get
            Return xIsSaved
        End Get
    End Property

    Public ReadOnly Property cmsgid() As Integer
        Get
            Return xcmsgid
        End Get
    End Property

    Public Property csubject() As String
        Get
            Return xcsubject
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and "" as equal, so replacing one with the other
            ' does not mark the message unsaved.
            If xcsubject <> value Then
                xcsubject = value
                xIsSaved = False
            End If
        End Set
    End Property

    Public Property ddateposted() As DateTime
        Get
            Return xddateposted
        End Get
        Set(ByVal value As DateTime)
            If xddateposted <> value Then
                xddateposted = value
                xIsSaved = False
            End If
        End Set
    End Property

    Public Property ddateupdated() As DateTime
        Get
            Return xddateupdated
        End Get
        Set(ByVal value As DateTime)
            If xddateupdated <> value Then
                xddateupdated = value
                xIsSaved = False
            End If
        End Set
    End Property

    Public Property cnickname_posted() As String
        Get
            Return xcnickname_posted
        End Get
        Set(ByVal value As String)
            If xcnickname_posted <> value Then
                xcnickname_posted = value
                xIsSaved = False
            End If
        End Set
    End Property

    Public Property cnickname_updated() As String
        Get
            Return xcnickname_updated
        End Get
        Set(ByVal value As String)
            If xcnickname_updated <> value Then
                xcnickname_updated = value
                xIsSaved = False
            End If
        End Set
    End Property

    Public Property ctext() As String
        Get
            Return xctext
        End Get
        Set(ByVal value As String)
            If xctext <> value Then
                xctext = value
                xIsSaved = False
            End If
        End Set
    End Property

    Public Property bdisabled() As Boolean
        Get
            Return xbdisabled
        End Get
        Set(ByVal value As Boolean)
            If xbdisabled <> value Then
                xbdisabled = value
                xIsSaved = False
            End If
        End Set
    End Property

    Public Shared Function GetLastest() As CMainMessage
        Dim ds As New DataSet
        Dim mm As CMainMessage = Nothing
        Dim bdd As New CBaseClass

        ' The subquery takes the highest cmsgid among rows with bdisabled = 0, so "latest" means
        ' newest by id, not by date; with no enabled row the result is Nothing.
        Dim da As New SqlDataAdapter(SQL_SELECT & " WHERE cmsgid in ( SELECT TOP 1 cmsgid FROM MainMessage WHERE bdisabled = 0 ORDER BY cmsgid DESC )", bdd.CnGarvadex)
        ' Fill opens the closed connection itself and closes it again afterwards.
        da.Fill(ds)

        For Each r As DataRow In ds.Tables(0).Rows
            mm = GetFromDataRow(r)
        Next

        Return mm
    End Function

    Public Shared Function GetMessage(ByVal cmsgid As Integer) As CMainMessage
        Dim ds As New DataSet
        Dim mm As CMainMessage = Nothing
        Dim bdd As New CBaseClass

        Dim da As New SqlDataAdapter(SQL_SELECT & " WHERE cmsgid = @cmsgid", bdd.CnGarvadex)
        da.SelectCommand.Parameters.AddWithValue("cmsgid", cmsgid)
        da.Fill(ds)

        ' No match leaves Nothing; if several rows matched, the last one read would be returned.
        For Each r As DataRow In ds.Tables(0).Rows
            mm = GetFromDataRow(r)
        Next

        Return mm
    End Function

    Public Shared Function GetMessages() As CMainMessage()
        Dim ds As New DataSet
        Dim mm As CMainMessage()
        Dim bdd As New CBaseClass
        Dim pos As Integer = 0

        Dim da As New SqlDataAdapter(SQL_SELECT, bdd.CnGarvadex)
        da.Fill(ds)
        ' Sized to the row count, so zero rows gives an empty array. The SELECT has no ORDER BY,
        ' so order is whatever the server returns.
        ReDim mm(ds.Tables(0).Rows.Count - 1)
        For Each r As DataRow In ds.Tables(0).Rows
            mm(pos) = GetFromDataRow(r)
            pos += 1
        Next

        Return mm
    End Function

    Private Shared Function GetFromDataRow(ByVal r As DataRow) As CMainMessage
        Dim mm As New CMainMessage

        ' Fields are set directly, bypassing the setters, so loading does not mark anything
        ' unsaved.
        mm.xcmsgid = r("cmsgid")
        ' Concatenating with "" turns DBNull into an empty string, and Trim removes surrounding
        ' spaces such as padding from fixed-length columns.
        mm.xcnickname_posted = (r("cnickname_posted") & "").Trim
        mm.xcnickname_updated = (r("cnickname_updated") & "").Trim
        mm.xcsubject = (r("csubject") & "").Trim
        mm.xctext = (r("ctext") & "").Trim
        ' A NULL date becomes Nothing, that is DateTime.MinValue. IIf evaluates both branches
        ' before choosing.
        mm.xddateposted = IIf(r("ddateposted") Is DBNull.Value, Nothing, r("ddateposted"))
        mm.xddateupdated = IIf(r("ddateupdated") Is DBNull.Value, Nothing, r("ddateupdated"))
        ' This goes through the setter, which can clear IsSaved, so it must stay before the line
        ' that sets IsSaved to True.
        mm.bdisabled = r("bdisabled")
        mm.xIsSaved = True

        Return mm
    End Function

    ''' <summary>
    ''' Writes every field whether or not anything changed, choosing INSERT or UPDATE from IsNew.
    ''' </summary>
    Public Sub Save(ByVal compte As String)
        Dim bdd As New CBaseClass
        Dim cmd As New SqlCommand
        cmd.Connection = bdd.CnGarvadex

        If IsNew Then
            ' The appended SELECT returns the identity created by this insert in the same scope,
            ' which ExecuteScalar reads below as the new id.
            cmd.CommandText = SQL_INSERT & "; SELECT CAST(SCOPE_IDENTITY() AS int)"
        Else
            cmd.CommandText = SQL_UPDATE
            cmd.Parameters.AddWithValue("@cmsgid", xcmsgid)
        End If

        cmd.Parameters.AddWithValue("@csubject", csubject)
        cmd.Parameters.AddWithValue("@ddateposted", ddateposted)
        ' Turns DateTime.MinValue back into NULL, the reverse of the loading mapping, so an empty
        ' update date round-trips.
        cmd.Parameters.AddWithValue("@ddateupdated", IIf(ddateupdated = Nothing, DBNull.Value, ddateupdated))
        cmd.Parameters.AddWithValue("@cnickname_posted", cnickname_posted)
        cmd.Parameters.AddWithValue("@cnickname_updated", cnickname_updated)
        cmd.Parameters.AddWithValue("@ctext", ctext)
        cmd.Parameters.AddWithValue("@bdisabled", bdisabled)

        ' Open is outside the Try, so a failed open skips the Finally. Once open, the connection
        ' is closed even if the command throws.
        cmd.Connection.Open()
        Try
            If IsNew Then
                xcmsgid = CInt(cmd.ExecuteScalar())
            Else
                cmd.ExecuteNonQuery()
            End If
        Finally
            cmd.Connection.Close()
        End Try

        ' Reached only when the command succeeded; after an exception IsSaved stays False and a
        ' new message keeps id 0.
        xIsSaved = True
    End Sub

End Class
End Namespace
