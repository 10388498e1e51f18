' Loads, stores and scores application forms kept in the Formulaires table, along with the
' per-evaluator notes kept in FormulaireNote. Shared methods list active forms, load one form by
' ID, disable a form, or accept a form by issuing a token through CFormulaireToken and then
' disabling it. Instance methods work from the form's ID. Save inserts a new row only while ID is
' 0, AddFormulaireNote keeps one note per gmid, and Moyenne averages the form's Cote scores once
' and caches the result. Each database call builds a new CBaseClass and opens and closes its
' CnGarvadex connection around the command.
Imports System.Data.SqlClient

Public Class Cformulaire

    ''' <summary>
    ''' Cache for Moyenne, where -1 means not yet computed. It also stays -1 when the form has no
    ''' notes, so in that case every read queries the database again.
    ''' </summary>
    Private xMoyenne As Single = -1

    'Propriétés
    Public ID As Integer
    Public Compte As String
    Public Interet As String
    Public Temps As String
    Public Implication As String
    Public Rang As Integer
    Public AutresServeurs As String
    Public Experience As String
    Public DateSend As Date

    'Méthodes statiques

    Public Shared Sub DeleteForm(ByVal formID As Integer)

        Dim CnBase As CBaseClass = New CBaseClass
        ' This is a soft delete: the row stays, but IsDisabled = 1 hides it from GetFormulaires.
        ' GetFormulaire does not filter on IsDisabled, so it can still load the form by ID.
        Dim CMyCommand As New SqlCommand("UPDATE formulaires SET IsDisabled = 1 WHERE ID = @ID", CnBase.CnGarvadex)
        With CMyCommand
            .Parameters.AddWithValue("@ID", formID)
            .Connection.Open()
            .ExecuteNonQuery()
            .Connection.Close()
        End With

    End Sub

    ''' <summary>
    ''' The token is created and its mail sent before the form is disabled. If CreateToken throws,
    ''' DeleteForm is not reached and the form stays in the active list. Only f.ID is read here, so
    ''' a form returned by GetFormulaires is enough.
    ''' </summary>
    Public Shared Sub AcceptForm(ByVal f As Cformulaire, ByVal teamtype As Integer, ByVal MyURL As String)
        Dim ff As New CFormulaireToken
        ff.CreateToken(f.ID, teamtype, MyURL)
        DeleteForm(f.ID)
    End Sub

    'Enumération
    Public Enum ConnectionTime

        ''' <summary>
        ''' Each member has an explicit value from 0 to 4, so a stored integer keeps its meaning
        ''' even if the members are reordered.
        ''' </summary>
        Aucun = 0
        Matin = 1
        ApresMidi = 2
        Soir = 3
        Nuit = 4

    End Enum

    'Properties
    Public ReadOnly Property Moyenne() As Single
        Get

            ' Only a real average (0 or more) passes this test, and then the cached value is
            ' returned without a database call.
            If xMoyenne >= 0 Then
                Return xMoyenne
            Else

                Dim GetNotes As Single = 0
                Dim nb As Integer = 0

                Dim CnBase As CBaseClass = New CBaseClass
                Dim CMyCommand As New SqlCommand("SELECT Cote From FormulaireNote WHERE FormulaireID = @FormulaireID", CnBase.CnGarvadex)
                CMyCommand.Parameters.AddWithValue("@FormulaireID", ID)
                Dim CReader As SqlDataReader = Nothing
                CnBase.CnGarvadex.Open()
                Try
                    CReader = CMyCommand.ExecuteReader()
                    ' Sums every Cote and counts the rows. For example, scores 3, 4 and 5 give a
                    ' sum of 12 over 3 rows.
                    While CReader.Read()
                        GetNotes += CSng(CReader(0))
                        nb += 1
                    End While
                Finally
                    ' Runs even when the query or a CSng conversion throws, so the reader and
                    ' connection are released before the exception leaves the getter.
                    If CReader IsNot Nothing Then CReader.Close()
                    CnBase.CnGarvadex.Close()
                End Try

                ' Continuing the example, 12 / 3 = 4 is returned and cached. With no rows the
                ' result is -1, which means no score rather than a low score.
                If nb > 0 Then
                    GetNotes = GetNotes / nb
                Else
                    GetNotes = -1
                End If

                xMoyenne = GetNotes
                Return GetNotes

            End If

        End Get
    End Property
    ''' <summary>
    ''' Returns only active forms (IsDisabled = 0), with just ID, Compte and DateSend filled; the
    ''' other strings stay Nothing and Rang stays 0. Moyenne and the note methods still work on
    ''' these objects because they only need ID. When no rows match, the result is a zero-length
    ''' array.
    ''' </summary>
    Shared Function GetFormulaires() As Cformulaire()

        Dim myFormulaires(-1) As Cformulaire

        Dim CnBase As CBaseClass = New CBaseClass()
        Dim CMyCommand As New SqlCommand("SELECT ID, Compte, DateSend from Formulaires WHERE IsDisabled = 0", CnBase.CnGarvadex)
        CnBase.CnGarvadex.Open()
        Dim CReader As SqlDataReader = CMyCommand.ExecuteReader()
        While CReader.Read()
            ' Grows the array by one slot per row. It starts at bound -1 (empty), the first row
            ' makes bound 0, the second makes bound 1, and each ReDim Preserve copies the existing
            ' elements.
            ReDim Preserve myFormulaires(UBound(myFormulaires) + 1)
            myFormulaires(UBound(myFormulaires)) = New Cformulaire()
            myFormulaires(UBound(myFormulaires)).ID = CReader(0)
            myFormulaires(UBound(myFormulaires)).Compte = CReader(1)
            myFormulaires(UBound(myFormulaires)).DateSend = CReader(2)
        End While
        CReader.Close()
        CnBase.CnGarvadex.Close()

        Return myFormulaires

    End Function

    ''' <summary>
    ''' Loads every column for the given ID, whether or not the form is disabled. If no row matches,
    ''' a blank Cformulaire with ID 0 is returned instead of Nothing.
    ''' </summary>
    Shared Function GetFormulaire(ByVal ID As Integer) As Cformulaire

        Dim myFormulaire As New Cformulaire
        Dim CnBase As CBaseClass = New CBaseClass()
        Dim CMyCommand As New SqlCommand("SELECT [ID], [Compte], [Interet], [Temps], [Implication], [Rang], [AutresServeurs], [Experience], [DateSend] from Formulaires WHERE [ID] = @ID", CnBase.CnGarvadex)
        CMyCommand.Parameters.AddWithValue("@ID", ID)
        CnBase.CnGarvadex.Open()
        Dim CReader As SqlDataReader = CMyCommand.ExecuteReader()
        While CReader.Read()
            With myFormulaire
                ' Each column is converted implicitly into the field's type. A NULL column arrives
                ' as DBNull, and converting it into these fields throws.
                .ID = CReader(0)
                .Compte = CReader(1)
                .Interet = CReader(2)
                .Temps = CReader(3)
                .Implication = CReader(4)
                .Rang = CReader(5)
                .AutresServeurs = CReader(6)
                .Experience = CReader(7)
                .DateSend = CReader(8)
            End With
        End While
        CReader.Close()
        CnBase.CnGarvadex.Close()

        Return myFormulaire

    End Function

    'Méthodes
    Sub Save()

        ' The new row's identity is not read back after the insert, so ID stays 0 on this
        ' instance. DateSend is not part of the insert.
        If ID = 0 Then
            Dim CnBase As CBaseClass = New CBaseClass()
            Dim CMyCommand As New SqlCommand
            With CMyCommand
                .Connection = CnBase.CnGarvadex
                .CommandText = "INSERT INTO formulaires (Compte, Interet, Temps, Implication, Rang, AutresServeurs, Experience) VALUES (@Compte, @Interet, @Temps, @Implication, @Rang, @AutresServeurs, @Experience)"
                .Parameters.AddWithValue("@Compte", Compte)
                .Parameters.AddWithValue("@Interet", Interet)
                .Parameters.AddWithValue("@Temps", Temps)
                .Parameters.AddWithValue("@Implication", Implication)
                .Parameters.AddWithValue("@Rang", Rang)
                .Parameters.AddWithValue("@AutresServeurs", AutresServeurs)
                .Parameters.AddWithValue("@Experience", Experience)
                .Connection.Open()
                .ExecuteNonQuery()
                .Connection.Close()
            End With
        End If

    End Sub


    ''' <summary>
    ''' Keeps at most one note per gmid and form. It counts the existing rows, then either updates
    ''' them or inserts a new row. Both commands share one connection, opened before the count and
    ''' closed after the write.
    ''' </summary>
    Sub AddFormulaireNote(ByVal gmid As Integer, ByVal note As String, ByVal cote As Single)
        Dim CnBase As CBaseClass = New CBaseClass()
        Dim CMyCommand As New SqlCommand("SELECT COUNT(*) From FormulaireNote WHERE GMID = @GMID and FormulaireID = @FormulaireID", CnBase.CnGarvadex)
        CMyCommand.Parameters.AddWithValue("@GMID", gmid)
        CMyCommand.Parameters.AddWithValue("@FormulaireID", ID)
        CnBase.CnGarvadex.Open()
        Dim Number As Integer = CMyCommand.ExecuteScalar()
        Dim CMyUpdate As New SqlCommand("", CnBase.CnGarvadex)
        ' Number holds the COUNT(*) result. Any non-zero count takes the update branch, which
        ' rewrites every matching row.
        If Number <> 0 Then
            CMyUpdate.CommandText = "UPDATE FormulaireNote SET Note = @Note, Cote = @Cote WHERE GMID = @GMID and FormulaireID = @FormulaireID"
            CMyUpdate.Parameters.AddWithValue("@Note", note)
            CMyUpdate.Parameters.AddWithValue("@Cote", cote)
            CMyUpdate.Parameters.AddWithValue("@GMID", gmid)
            CMyUpdate.Parameters.AddWithValue("@FormulaireID", ID)
        Else
            CMyUpdate.CommandText = "INSERT INTO FormulaireNote (Note, Cote, GMID, FormulaireID) VALUES (@Note, @Cote, @GMID, @FormulaireID)"
            CMyUpdate.Parameters.AddWithValue("@Note", note)
            CMyUpdate.Parameters.AddWithValue("@Cote", cote)
            CMyUpdate.Parameters.AddWithValue("@GMID", gmid)
            CMyUpdate.Parameters.AddWithValue("@FormulaireID", ID)
        End If
        CMyUpdate.ExecuteNonQuery()
        CnBase.CnGarvadex.Close()
    End Sub

    ''' <summary>
    ''' Fill opens and closes the connection on its own because it is passed in closed. The array is
    ''' sized to the row count, so a form with no notes yields an empty array with bound -1.
    ''' </summary>
    Function GetFormulaireNotes() As CFormulaireNote()
        Dim CnBase As CBaseClass = New CBaseClass()
        Dim i As Integer = 0
        Dim CMyAdapter As New SqlDataAdapter("SELECT ID, Note, Cote, GMID from FormulaireNote WHERE FormulaireID = @FormulaireID", CnBase.CnGarvadex)
        With CMyAdapter

            .SelectCommand.Parameters.AddWithValue("@FormulaireID", ID)

            Dim dt As New DataTable
            .Fill(dt)

            Dim Notes(dt.Rows.Count - 1) As CFormulaireNote

            For Each dr As DataRow In dt.Rows
                Dim n As New CFormulaireNote
                With n
                    .ID = dr(0)
                    .Note = dr(1)
                    .Cote = dr(2)
                    ' Set from this instance rather than read from the row, since the query
                    ' already filters on this ID.
                    .FormulaireID = ID
                    .GMID = dr(3)
                End With
                Notes(i) = n
                i += 1
            Next

            Return Notes

        End With
    End Function

    ''' <summary>
    ''' Returns Nothing when this gmid has no note on the form. If several rows match, the loop
    ''' leaves the last one read.
    ''' </summary>
    Function GetFormulaireNote(ByVal gmid As Integer) As CFormulaireNote

        Dim CnBase As CBaseClass = New CBaseClass()
        Dim CMyAdapter As New SqlDataAdapter("SELECT ID, Note, Cote from FormulaireNote WHERE GMID = @GMID and FormulaireID = @FormulaireID", CnBase.CnGarvadex)
        With CMyAdapter

            .SelectCommand.Parameters.AddWithValue("@GMID", gmid)
            .SelectCommand.Parameters.AddWithValue("@FormulaireID", ID)

            Dim dt As New DataTable
            .Fill(dt)

            Dim note As CFormulaireNote = Nothing

            For Each dr As DataRow In dt.Rows
                note = New CFormulaireNote
                note.ID = dr(0)
                note.Note = dr(1)
                note.Cote = dr(2)
                note.FormulaireID = ID
                note.GMID = gmid
            Next

            Return note

        End With
    End Function

End Class
''' <summary>
''' Holds one FormulaireNote row: the note text, its numeric Cote score, and the form and gmid it
''' belongs to.
''' </summary>
Public Class CFormulaireNote

    Public ID As Integer
    Public Note As String
    Public Cote As Single
    Public FormulaireID As Integer
    Public GMID As Integer

End Class
