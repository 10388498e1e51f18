' Keeps a player's file: warnings from tblAvertissement and GM notes from the Dossier table, both
' keyed by the player's ID. GetFrom fills the Averts and Notes lists with CAvert and CNote
' objects, while PostNote and PostAvert insert under the ID held in xJoueurID, so that ID must
' first be set through GetFrom or JoueurID. Each method opens and closes its own connection from a
' new CBaseClass.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Public Class CDossier

    Private xJoueurID As Integer
    ''' <summary>
    ''' An ArrayList of CAvert, filled by GetFrom.
    ''' </summary>
    Public Averts As New ArrayList
    ''' <summary>
    ''' An ArrayList of CNote, filled by GetFrom.
    ''' </summary>
    Public Notes As New ArrayList

    Public Property JoueurID() As Integer
        Get
            Return Me.xJoueurID
        End Get
        Set(ByVal value As Integer)
            Me.xJoueurID = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the player ID, then reads warnings and notes one after the other on a single
    ''' connection; the first reader is closed before the second query runs, because SqlClient
    ''' allows one open reader per connection by default. Rows are appended to the lists as they
    ''' stand, so a second call adds them again.
    ''' </summary>
    Public Sub GetFrom(ByVal ID As Integer)

        xJoueurID = ID
        Dim Cnx As New CBaseClass
        Cnx.CnGarvadex.Open()
        Dim Rd As SqlDataReader = Nothing
        Try
        Dim cmdAvert As SqlCommand = New SqlCommand("SELECT [ID], [Player], [GM], [Message], [Date] FROM tblAvertissement WHERE Player = " & ID, Cnx.CnGarvadex)
        Dim cmdNote As SqlCommand = New SqlCommand("SELECT [ID], [Index], [Note], [Date], [GMNom] FROM Dossier WHERE [Index] = " & ID, Cnx.CnGarvadex)
        Rd = cmdAvert.ExecuteReader
        While Rd.Read
            Dim Tmp As New CAvert
            Tmp.ID = Rd("ID")
            ' The warning's GM column fills GMNom; the Player column is selected but not stored.
            Tmp.GMNom = Rd("GM")
            Tmp.Note = Rd("Message")
            Tmp.Date = Rd("Date")
            Averts.Add(Tmp)
        End While
        Rd.Close()

        Rd = cmdNote.ExecuteReader
        While Rd.Read
            Dim Tmp As New CNote
            Tmp.ID = Rd("ID")
            Tmp.GMNom = Rd("GMNom")
            Tmp.Note = Rd("Note")
            Tmp.Date = Rd("Date")
            Notes.Add(Tmp)
        End While
        Rd.Close()
        Finally
            ' Closing an already closed reader does nothing, and this also closes one left open
            ' when a loop throws.
            If Rd IsNot Nothing Then Rd.Close()
            Cnx.CnGarvadex.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Removes one note by its own ID, whether or not a CDossier is loaded.
    ''' </summary>
    Public Shared Sub DeleteNote(ByVal NoteID As Integer)

        Dim Cnx As New CBaseClass
        Cnx.CnGarvadex.Open()
        Dim Cmd As SqlCommand = New SqlCommand("DELETE FROM Dossier WHERE ID = " & NoteID, Cnx.CnGarvadex)
        Cmd.ExecuteNonQuery()
        Cnx.CnGarvadex.Close()

    End Sub

    Public Shared Sub DeleteAvert(ByVal AvertID As Integer)

        Dim Cnx As New CBaseClass
        Cnx.CnGarvadex.Open()
        Dim Cmd As SqlCommand = New SqlCommand("DELETE FROM tblAvertissement WHERE ID = " & AvertID, Cnx.CnGarvadex)
        Cmd.ExecuteNonQuery()
        Cnx.CnGarvadex.Close()

    End Sub

    ''' <summary>
    ''' Adds a note for the current player without a Date in the statement; the connection is closed
    ''' in Finally even if the insert throws.
    ''' </summary>
    Public Sub PostNote(ByVal GMNom As String, ByVal Note As String)

        Dim Cnx As New CBaseClass
        Cnx.CnGarvadex.Open()
        Try
        Dim Cmd As SqlCommand = New SqlCommand("INSERT INTO Dossier ([Index], Note, GMNom) VALUES (@Index, @Note, @GmNom)", Cnx.CnGarvadex)
        Cmd.Parameters.AddWithValue("@Index", Me.xJoueurID)
        Cmd.Parameters.AddWithValue("@Note", Note)
        Cmd.Parameters.AddWithValue("@GMNom", GMNom)
        Cmd.ExecuteNonQuery()
        Finally
            Cnx.CnGarvadex.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same pattern for a warning, storing the GM name, the message and the player ID.
    ''' </summary>
    Public Sub PostAvert(ByVal GMNom As String, ByVal Note As String)

        Dim Cnx As New CBaseClass
        Cnx.CnGarvadex.Open()
        Try
        Dim Cmd As SqlCommand = New SqlCommand("INSERT INTO tblAvertissement (GM, Message, Player) VALUES (@GM, @Message, @Player)", Cnx.CnGarvadex)
        Cmd.Parameters.AddWithValue("@GM", GMNom)
        Cmd.Parameters.AddWithValue("@Message", Note)
        Cmd.Parameters.AddWithValue("@Player", Me.xJoueurID)
        Cmd.ExecuteNonQuery()
        Finally
            Cnx.CnGarvadex.Close()
        End Try

    End Sub

End Class

''' <summary>
''' Holds one warning row; GetFrom fills it.
''' </summary>
Public Class CAvert

    Public Property [Date]() As Date
        Get
            Return Me.xDate
        End Get
        Set(ByVal value As Date)
            Me.xDate = value
        End Set
    End Property

    Public Property ID() As Integer
        Get
            Return Me.xID
        End Get
        Set(ByVal value As Integer)
            Me.xID = value
        End Set
    End Property

    Public Property GMNom() As String
        Get
            Return Me.xGMNom
        End Get
        Set(ByVal value As String)
            Me.xGMNom = value
        End Set
    End Property

    Public Property Note() As String
        Get
            Return Me.xNote
        End Get
        Set(ByVal value As String)
            Me.xNote = value
        End Set
    End Property

    Private xNote As String
    Private xGMNom As String
    Private xID As Integer
    Private xDate As Date
End Class

''' <summary>
''' Has the same shape as CAvert, for one row of Dossier.
''' </summary>
Public Class CNote
    Private xNote As String
    Private xGMNom As String
    Private xID As Integer
    Private xDate As Date

    Public Property ID() As Integer
        Get
            Return Me.xID
        End Get
        Set(ByVal value As Integer)
            Me.xID = value
        End Set
    End Property

    Public Property [Date]() As Date
        Get
            Return Me.xDate
        End Get
        Set(ByVal value As Date)
            Me.xDate = value
        End Set
    End Property

    Public Property GMNom() As String
        Get
            Return Me.xGMNom
        End Get
        Set(ByVal value As String)
            Me.xGMNom = value
        End Set
    End Property

    Public Property Note() As String
        Get
            Return Me.xNote
        End Get
        Set(ByVal value As String)
            Me.xNote = value
        End Set
    End Property

End Class
