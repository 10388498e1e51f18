' Bug reports and their follow-up notes in a SQL Server database: CBugBase holds the fields both
' share, CBug maps the Bugs table and CBugNote maps the BugInfo table, linked through
' BugInfo.BugID. Most methods open a connection from a new CBaseClass; overloads that take an open
' connection let a caller run several lookups without reopening. Description is HTML-encoded by
' its setter and decoded by its getter, so rows loaded from the database and text set by callers
' are held the same way, and posting writes the decoded text. Status travels as the integer of
' BugStatus.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Web
Public MustInherit Class CBugBase

    Public ID As Integer
    ''' <summary>
    ''' CompteIDGM tells whether CompteID is a GM account or a player account; GetPosterName picks
    ''' its lookup from it.
    ''' </summary>
    Public CompteID As Integer, CompteIDGM As Boolean
    ''' <summary>
    ''' Holds the HTML-encoded form of the description; only the Description property reads or
    ''' writes it.
    ''' </summary>
    Protected xDescription As String
    Public FileName As String
    Public PostedDate As Date
    Public Status As BugStatus = BugStatus.New

    ''' <summary>
    ''' Stored by position: New 0, Resolved 1, Ignored 2, Acknowledged 3, ToTest 4, CantCorrect 5,
    ''' AskAcknowledged 6, Code12 7, so reordering the members changes what stored rows mean.
    ''' </summary>
    Public Enum BugStatus
        [New]
        Resolved
        Ignored
        Acknowledged
        ToTest
        CantCorrect
        AskAcknowledged
        Code12
    End Enum

    ''' <summary>
    ''' The setter encodes and the getter decodes, so "a&lt;b" is kept as "a&amp;lt;b" and read back
    ''' as "a&lt;b".
    ''' </summary>
    Public Property Description() As String
        Get
            Return HttpUtility.HtmlDecode(Me.xDescription)
        End Get
        Set(ByVal value As String)
            Me.xDescription = HttpUtility.HtmlEncode(value)
        End Set
    End Property

    ''' <summary>
    ''' A GM poster gives the nickname; a player gives the character name, followed by ", " and the
    ''' race text when Race converts to True. This overload runs its lookups on the caller's open
    ''' connection.
    ''' </summary>
    Public Function GetPosterName(ByVal CnxOpen As SqlConnection) As String
        If CompteIDGM Then
            Return CGM.GetNickName(Me.CompteID, CnxOpen)
        Else
            Dim Perso As CPersonnage = CInscription.GetPersoRace(Me.CompteID, CnxOpen)
            If Perso.Race Then Return Perso.Personnage & ", " & Perso.RaceString
            Return Perso.Personnage
        End If
    End Function

    ''' <summary>
    ''' Makes the same choice as the overload above, but lets each lookup get its own connection.
    ''' </summary>
    Public Function GetPosterName() As String
        If CompteIDGM Then
            Return CGM.GetNickName(Me.CompteID)
        Else
            Dim Perso As CPersonnage = CInscription.GetPersoRace(Me.CompteID)
            If Perso.Race Then Return Perso.Personnage & ", " & Perso.RaceString
            Return Perso.Personnage
        End If
    End Function

    ''' <summary>
    ''' Removes one note row from BugInfo, matched by the note's own ID and not by BugID.
    ''' </summary>
    Public Shared Sub DeleteMsg(ByVal MsgID As Integer)
        Dim Cnx As New CBaseClass
        Dim Cmd As New SqlCommand
        Cmd.Connection = Cnx.CnGarvadex
        Cmd.CommandText = "DELETE from BugInfo WHERE [ID] = " & MsgID
        Cmd.Connection.Open()
        Cmd.ExecuteNonQuery()
        Cmd.Connection.Close()
    End Sub

    ''' <summary>
    ''' Gives the French label for Status; an integer outside the enum gives an empty string. The
    ''' property has no type, so callers receive an Object.
    ''' </summary>
    Public ReadOnly Property StatusString()
        Get
            Select Case Me.Status
                Case BugStatus.New
                    Return "Nouveau"
                Case BugStatus.Ignored
                    Return "Ignoré"
                Case BugStatus.Resolved
                    Return "Corrigé"
                Case BugStatus.Acknowledged
                    Return "Confirmé"
                Case BugStatus.ToTest
                    Return "A Tester"
                Case BugStatus.CantCorrect
                    Return "Impossible à corriger"
                Case BugStatus.AskAcknowledged
                    Return "Demande confirmation"
                Case BugStatus.Code12
                    Return "Code 12"
            End Select
            Return ""
        End Get
    End Property

End Class

Public Class CBug
    Inherits CBugBase

    Public KeyWords As String

    ''' <summary>
    ''' Inserts a Bugs row; ID, PostedDate and FileName are not in the statement, so the new ID has
    ''' to be read back, for example with GetLastID, and a file is attached later with SetFileName.
    ''' </summary>
    Public Sub Post()

        Dim Cnx As New CBaseClass
        Dim Cmd As New SqlCommand("INSERT INTO Bugs (Description, CompteID, CompteIDGM, Status, KeyWords) VALUES (@Description, @CompteID, @CompteIDGM, @Status, @KeyWords)", Cnx.CnGarvadex)
        Cmd.Parameters.AddWithValue("@Description", Me.Description)
        Cmd.Parameters.AddWithValue("@CompteID", Me.CompteID)
        Cmd.Parameters.AddWithValue("@CompteIDGM", Me.CompteIDGM)
        Cmd.Parameters.AddWithValue("@Status", Me.Status)
        Cmd.Parameters.AddWithValue("@Keywords", Me.KeyWords)
        Cmd.Connection.Open()
        Cmd.ExecuteNonQuery()
        Cmd.Connection.Close()
    End Sub

    ''' <summary>
    ''' Returns the highest ID in Bugs, which is the row just posted only when no other insert came
    ''' in between.
    ''' </summary>
    Public Shared Function GetLastID() As Integer
        Dim Cnx As New CBaseClass
        Cnx.CnGarvadex.Open()
        Dim Cmd As New SqlCommand("SELECT MAX(ID) From Bugs", Cnx.CnGarvadex)
        GetLastID = Cmd.ExecuteScalar
        Cnx.CnGarvadex.Close()
    End Function

    ''' <summary>
    ''' Moves a bug from New to Acknowledged (value 3) only; any other status is left as it is, so a
    ''' resolved or ignored bug stays that way.
    ''' </summary>
    Public Shared Sub ConfirmBug(ByVal idx As Integer)

        Dim Cnx As New CBaseClass
        Dim Cmd As New SqlCommand("SELECT Status from Bugs WHERE [ID] = " & idx, Cnx.CnGarvadex)
        Cnx.CnGarvadex.Open()
        Dim exStatus As BugStatus = Cmd.ExecuteScalar
        If exStatus = BugStatus.New Then
            Dim Cmd2 As New SqlCommand("UPDATE Bugs SET Status = 3 WHERE [ID] = " & idx, Cnx.CnGarvadex)
            Cmd2.ExecuteNonQuery()
        End If
        Cnx.CnGarvadex.Close()

    End Sub

    ''' <summary>
    ''' Opens a connection just for the count; the return type is left off, so the Integer comes
    ''' back as Object.
    ''' </summary>
    Public Shared Function CountSubMessage(ByVal idx As Integer)

        Dim Cnx As New CBaseClass
        Cnx.CnGarvadex.Open()
        Dim nb As Integer = CountSubMessage(idx, Cnx.CnGarvadex)
        Cnx.CnGarvadex.Close()
        Return nb

    End Function

    ''' <summary>
    ''' Counts the BugInfo notes whose BugID is idx, which is zero when the bug has none.
    ''' </summary>
    Public Shared Function CountSubMessage(ByVal idx As Integer, ByVal CnxOpen As SqlConnection) As Integer

        Dim Cmd As New SqlCommand("SELECT COUNT(*) from BugInfo Where BugID = " & idx, CnxOpen)
        Return Cmd.ExecuteScalar()

    End Function

    Public Shared Sub SetStatus(ByVal idx As Integer, ByVal status As BugStatus)

        Dim Cnx As New CBaseClass
        Cnx.CnGarvadex.Open()
        ' The enum is concatenated as its number, so ToTest writes Status = 4.
        Dim Cmd As New SqlCommand("UPDATE Bugs SET Status = " & status & " WHERE [ID] = " & idx, Cnx.CnGarvadex)
        Cmd.ExecuteNonQuery()
        Cnx.CnGarvadex.Close()

    End Sub

    Public Shared Sub DeleteBug(ByVal idx As Integer)

        Dim Cnx As New CBaseClass
        Cnx.CnGarvadex.Open()
        ' The bug row is deleted first, then the same command is reused to delete every note
        ' attached to it.
        Dim Cmd As New SqlCommand("DELETE Bugs WHERE [ID] = " & idx, Cnx.CnGarvadex)
        Cmd.ExecuteNonQuery()
        Cmd.CommandText = "DELETE BugInfo WHERE BugID = " & idx
        Cmd.ExecuteNonQuery()
        Cnx.CnGarvadex.Close()

    End Sub

    ''' <summary>
    ''' Builds and stores a note for the bug, then promotes the bug from New to Acknowledged when
    ''' ConfirmBug is set; the promotion runs after the insert, so an insert that throws leaves the
    ''' status unchanged.
    ''' </summary>
    Public Shared Sub PostNote(ByVal dBugID As Integer, ByVal dCompteID As Integer, ByVal bIsGM As Boolean, ByVal ConfirmBug As Boolean, ByVal sDescription As String)

        Dim bg As CBugNote = New CBugNote
        bg.BugID = dBugID
        bg.CompteID = dCompteID
        bg.CompteIDGM = bIsGM
        bg.PostedDate = Date.Now
        bg.Description = sDescription
        bg.Post()
        If ConfirmBug Then CBug.ConfirmBug(dBugID)
    End Sub

    Public Shared Function GetBug(ByVal ID As Integer) As CBug

        Dim Cnx As New CBaseClass
        Cnx.CnGarvadex.Open()
        Dim Cmd As New SqlCommand("SELECT ID, PostedDate, Description, CompteID, CompteIDGM, Status, KeyWords, FileName FROM Bugs WHERE ID = " & ID, Cnx.CnGarvadex)
        Dim Rd As SqlDataReader = Cmd.ExecuteReader
        ' Stays Nothing when no row has this ID; if several rows matched, the last one read would
        ' win.
        GetBug = Nothing

        While Rd.Read
            GetBug = New CBug
            GetBug.ID = CType(Rd(0), Integer)
            GetBug.PostedDate = CType(Rd(1), Date)
            GetBug.Description = CType(Rd(2), String)
            GetBug.CompteID = CType(Rd(3), Integer)
            GetBug.CompteIDGM = CType(Rd(4), Boolean)
            GetBug.Status = CType(Rd(5), Integer)
            ' Appending "" turns a database NULL into an empty string instead of a failed cast.
            GetBug.KeyWords = CType(Rd(6) & "", String)
            GetBug.FileName = CType(Rd(7) & "", String)
        End While
        Rd.Close()
        Cnx.CnGarvadex.Close()
    End Function


    ''' <summary>
    ''' Needs ID to be set. Takes the note with the highest BugInfo ID as the newest; when the bug
    ''' has no notes, MAX gives NULL, max &amp; "" is "", and a note is built from the bug's own
    ''' date and poster instead.
    ''' </summary>
    Public Function GetLastPost(ByVal CnxOpen As SqlClient.SqlConnection) As CBugNote

        GetLastPost = Nothing
        Dim Cmd As New SqlCommand("select max(id) from buginfo where bugid = " & ID, CnxOpen)
        Dim max As Object = Cmd.ExecuteScalar
        If max & "" = "" Then
            GetLastPost = New CBugNote
            GetLastPost.PostedDate = Me.PostedDate
            GetLastPost.CompteID = Me.CompteID
            GetLastPost.CompteIDGM = Me.CompteIDGM
        Else
            ' Reuses the same command with new text on the caller's open connection.
            Cmd.CommandText = "SELECT PostedDate, CompteID, CompteIDGM From BugInfo WHERE [ID] = " & CInt(max)
            Dim Rd As SqlDataReader = Cmd.ExecuteReader
            While Rd.Read
                GetLastPost = New CBugNote
                GetLastPost.PostedDate = CType(Rd(0), Date)
                GetLastPost.CompteID = CType(Rd(1), Integer)
                GetLastPost.CompteIDGM = CType(Rd(2), Boolean)
            End While
            Rd.Close()
        End If
    End Function

    ''' <summary>
    ''' Opens its own connection around the overload above.
    ''' </summary>
    Public Function GetLastPost() As CBugNote
        Dim Cnx As New CBaseClass
        Cnx.CnGarvadex.Open()
        GetLastPost = GetLastPost(Cnx.CnGarvadex)
        Cnx.CnGarvadex.Close()
    End Function

    ''' <summary>
    ''' Returns every bug with the highest ID first; an empty table gives an empty array, not
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetBugs() As CBug()

        Dim Cnx As New CBaseClass
        Dim bugs As CBug() = New CBug() {}
        Cnx.CnGarvadex.Open()
        Dim Cmd As New SqlCommand("SELECT ID, PostedDate, Description, CompteId, CompteIDGM, Status, KeyWords, FileName FROM Bugs ORDER BY [ID] DESC", Cnx.CnGarvadex)
        Dim Rd As SqlDataReader = Cmd.ExecuteReader
        While Rd.Read
            ' Grows the array by one slot for each row, so UBound then points at the new slot.
            ReDim Preserve bugs(bugs.Length)
            bugs(UBound(bugs)) = New CBug
            bugs(UBound(bugs)).ID = CType(Rd(0), Integer)
            bugs(UBound(bugs)).PostedDate = CType(Rd(1), Date)
            bugs(UBound(bugs)).Description = CType(Rd(2), String)
            bugs(UBound(bugs)).CompteID = CType(Rd(3), Integer)
            bugs(UBound(bugs)).CompteIDGM = CType(Rd(4), Boolean)
            bugs(UBound(bugs)).Status = CType(Rd(5), Integer)
            bugs(UBound(bugs)).KeyWords = CType(Rd(6) & "", String)
            bugs(UBound(bugs)).FileName = CType(Rd(7) & "", String)
        End While
        Rd.Close()
        Cnx.CnGarvadex.Close()
        Return bugs
    End Function


    Public Shared Sub SetFileName(ByVal idx As Integer, ByVal FileName As String)

        Dim Cnx As New CBaseClass
        Cnx.CnGarvadex.Open()
        ' FileName is passed as a parameter, so its characters are stored exactly as given.
        Dim Cmd As New SqlCommand("UPDATE Bugs SET FileName = @FileName WHERE [ID] = " & idx, Cnx.CnGarvadex)
        Cmd.Parameters.AddWithValue("@FileName", FileName)
        Cmd.ExecuteNonQuery()
        Cnx.CnGarvadex.Close()

    End Sub

    ''' <summary>
    ''' Returns the notes of this bug in whatever order the server sends them, since there is no
    ''' ORDER BY; each Description passes through the encoding setter.
    ''' </summary>
    Public Function GetBugNotes() As CBugNote()

        Dim notes As CBugNote() = New CBugNote() {}
        Dim Cnx As New CBaseClass
        Cnx.CnGarvadex.Open()
        Dim Cmd As New SqlCommand("SELECT ID, PostedDate, Description, CompteID, CompteIDGM From BugInfo WHERE BugID = " & Me.ID, Cnx.CnGarvadex)
        Dim Rd As SqlDataReader = Cmd.ExecuteReader
        While Rd.Read
            ReDim Preserve notes(notes.Length)
            notes(UBound(notes)) = New CBugNote
            With notes(UBound(notes))
                .BugID = Me.ID
                ' Values are read by column name and converted late-bound to each member's type.
                .CompteID = Rd("CompteID")
                .CompteIDGM = Rd("CompteIDGM")
                .ID = Rd("ID")
                .PostedDate = Rd("PostedDate")
                .Description = Rd("Description")
            End With
        End While
        Rd.Close()
        Cnx.CnGarvadex.Close()
        Return notes
    End Function

    ''' <summary>
    ''' Writes the ID in hexadecimal after a fixed "000", so ID 255 gives "000FF".
    ''' </summary>
    Public Function GetHashID() As String
        Return "000" & Hex(Me.ID)
    End Function

End Class


''' <summary>
''' A follow-up note on a bug; BugID ties it to its row in Bugs.
''' </summary>
Public Class CBugNote
    Inherits CBugBase

    Public BugID As Integer

    ''' <summary>
    ''' Inserts one BugInfo row; PostedDate and ID are not in the statement.
    ''' </summary>
    Public Sub Post()
        Dim Cnx As New CBaseClass
        Dim Cmd As New SqlCommand("INSERT INTO BugInfo (Description, CompteID, CompteIDGM, BugID) VALUES (@Description, @CompteID, @CompteIDGM, @BugID)", Cnx.CnGarvadex)
        Cmd.Parameters.AddWithValue("@Description", Me.Description)
        Cmd.Parameters.AddWithValue("@CompteID", Me.CompteID)
        Cmd.Parameters.AddWithValue("@CompteIDGM", Me.CompteIDGM)
        Cmd.Parameters.AddWithValue("@BugID", Me.BugID)
        Cnx.CnGarvadex.Open()
        Cmd.ExecuteNonQuery()
        Cnx.CnGarvadex.Close()
    End Sub

End Class
