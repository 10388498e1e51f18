Imports System.Drawing
Imports System.Data
Imports System.Web
Imports System.Data.SqlClient
Imports System.Configuration

''' <summary>
''' Holds one registration row of the insc table. The shared lookups (by email, by login, by index,
''' or all rows with a filtered ORDER BY) each turn rows into objects through GetFromDataRow, which
''' writes the fields directly. The background text is kept apart in xBG and fetched lazily by BG
''' with its own query, because SQL_SELECT does not read cbackground. Save chooses INSERT or UPDATE
''' from IsNew. For an update it first reloads the stored row, so that after writing it can compare
''' old and new values and then create the game account, change its password or block state through
''' CSphereAccount, and send mails through CMail. GetInscriptionText builds an HTML summary whose
''' detail depends on the GM level it is given.
''' </summary>
Public Class CInscription
    Inherits CBaseObj


    ''' <summary>
    ''' The column list matches what GetFromDataRow reads; cbackground is left out so BG loads it
    ''' separately. The trailing space lets callers append WHERE or ORDER BY directly.
    ''' </summary>
    Private Const SQL_SELECT As String = "SELECT [index], [prenom], [nom], [age], [email], [comm], [pays], [ville], [sexe], [compte], [pass], [new], [isblocked], [datesend], [perso], [race], [gmid], bGarvadexAware FROM insc "

    ''' <summary>
    ''' The batch ends with SELECT CAST(SCOPE_IDENTITY() AS int), so ExecuteScalar in Save returns
    ''' the identity of the row just inserted, and Save stores it in xIndex.
    ''' </summary>
    Private Const SQL_INSERT As String = "INSERT INTO insc " & _
        "(prenom, nom, age, email, comm, pays, ville, " & _
        "sexe, compte, pass, new, isblocked, datesend, race, perso, gmid, cbackground, bGarvadexAware) " & _
        "VALUES (@prenom, @nom, @age, @email, @comm, @pays, @ville," & _
        "@sexe, @compte, @pass, @new, @isblocked, @datesend, @race, @perso, @gmid, @cbackground, @bGarvadexAware); " & _
        "SELECT CAST(SCOPE_IDENTITY() AS int)"

    Private Const SQL_UPDATE As String = "UPDATE insc SET " & _
        "prenom = @prenom, nom = @nom, age = @age, " & _
        "email = @email, comm = @comm, pays = @pays, ville = @ville, " & _
        "sexe = @sexe, compte = @compte, pass = @pass, new = @new, " & _
        "isblocked = @isblocked, datesend = @datesend, race = @race, " & _
        "perso = @perso, gmid = @gmid, cbackground = @cbackground, " & _
        "bGarvadexAware = @bGarvadexAware " & _
        "WHERE [index] = @index"


    ''' <summary>
    ''' Stored as an integer in the race column and cast back in GetFromDataRow. None (0) means no
    ''' race was chosen, and GetInscriptionText shows the character block only when Race is greater
    ''' than None.
    ''' </summary>
    Public Enum RaceID
        None = 0
        Landolor = 1
        Elevorne = 2
        Naturilia = 3
        Histrion = 4
        Makadok = 5
        Orchilion = 6
        Spanius = 7
        Indarion = 8
        Noctarius = 9
    End Enum

#Region "DECLARATION ET PROPRIÉTÉS"
    ''' <summary>
    ''' Identity key of the row; it stays 0 until a loader fills it or an insert in Save assigns it.
    ''' Index is read-only, so only code in this class writes it.
    ''' </summary>
    Protected xIndex As Integer = 0


    Protected xPrenom As String = ""

    Public ReadOnly Property Index() As Integer
        Get
            Return xIndex
        End Get
    End Property
    ''' <summary>
    ''' Like Perso, GMID and DateCreated, this setter clears xIsSaved only when the new value
    ''' differs from the current one; the plain setters further down never touch xIsSaved.
    ''' </summary>
    Public Property Prenom() As String
        Get
            Return xPrenom
        End Get
        Set(ByVal value As String)
            If value <> xPrenom Then
                xPrenom = value
                xIsSaved = False
            End If
        End Set
    End Property

    Protected xPerso As String = ""

    Public Property Perso() As String
        Get
            Return xPerso
        End Get
        Set(ByVal value As String)
            If value <> xPerso Then
                xPerso = value
                xIsSaved = False
            End If
        End Set
    End Property


    Protected xRace As RaceID = RaceID.None

    Public Property Race() As RaceID
        Get
            Return xRace
        End Get
        Set(ByVal value As RaceID)
            If value <> xRace Then
                xRace = value
            End If
        End Set
    End Property

    Protected xGMID As Integer = 0

    Public Property GMID() As Integer
        Get
            Return xGMID
        End Get
        Set(ByVal value As Integer)
            If value <> xGMID Then
                xGMID = value
                xIsSaved = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Maps each race to its display name (Elevorne gets the accented spelling). None and any
    ''' undefined numeric value give an empty string.
    ''' </summary>
    Public ReadOnly Property RaceString() As String
        Get
            Select Case xRace
                Case RaceID.None
                    Return ""
                Case RaceID.Elevorne
                    Return "Élévorne"
                Case RaceID.Histrion
                    Return "Histrion"
                Case RaceID.Indarion
                    Return "Indarion"
                Case RaceID.Landolor
                    Return "Landolor"
                Case RaceID.Makadok
                    Return "Makadok"
                Case RaceID.Naturilia
                    Return "Naturilia"
                Case RaceID.Noctarius
                    Return "Noctarius"
                Case RaceID.Orchilion
                    Return "Orchilion"
                Case RaceID.Spanius
                    Return "Spanius"
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    Public Property Nom() As String
        Get
            Return xNom
        End Get
        Set(ByVal value As String)
            xNom = value
        End Set
    End Property
    Protected xNom As String = ""

    Public Property Age() As Integer
        Get
            Return xAge
        End Get
        Set(ByVal value As Integer)
            xAge = value
        End Set
    End Property
    Protected xAge As Integer = 0

    Public Property Email() As String
        Get
            Return xEmail
        End Get
        Set(ByVal value As String)
            xEmail = value
        End Set
    End Property
    Protected xEmail As String = ""

    Public Property Communication() As String
        Get
            Return xCommunication
        End Get
        Set(ByVal value As String)
            xCommunication = value
        End Set
    End Property
    Protected xCommunication As String = ""

    Public Property Pays() As String
        Get
            Return xPays
        End Get
        Set(ByVal value As String)
            xPays = value
        End Set
    End Property
    Protected xPays As String = ""

    Public Property Ville() As String
        Get
            Return xVille
        End Get
        Set(ByVal value As String)
            xVille = value
        End Set
    End Property
    Protected xVille As String = ""

    Public Property Sexe() As String
        Get
            Return xSexe
        End Get
        Set(ByVal value As String)
            xSexe = value
        End Set
    End Property
    Protected xSexe As String = ""

    Public Property Compte() As String
        Get
            Return xCompte
        End Get
        Set(ByVal value As String)
            xCompte = value
        End Set
    End Property
    Protected xCompte As String = ""

    Public Property Password() As String
        Get
            Return xPassword
        End Get
        Set(ByVal value As String)
            xPassword = value
        End Set
    End Property
    Protected xPassword As String = ""

    ''' <summary>
    ''' On first read, while xBG is Nothing, queries cbackground for the current Index; a DB null or
    ''' a missing row becomes "" through String.Concat, then is trimmed and cached. The returned
    ''' text has CRLF replaced by &lt;br /&gt;, while xBG keeps the raw text. Any exception is
    ''' turned into red HTML error text instead of being thrown, and xBG then remains Nothing, which
    ''' Save and GetInscriptionText check to detect the failure.
    ''' </summary>
    Public Property BG() As String
        Get
            Try
                If xBG Is Nothing Then
                    Dim cnBG As New CBaseClass
                    Dim cmBG As New SqlCommand("SELECT cbackground FROM insc WHERE [Index] = @Index", cnBG.CnGarvadex)
                    cmBG.Parameters.AddWithValue("@Index", Index)
                    cmBG.Connection.Open()
                    Try
                        xBG = String.Concat(cmBG.ExecuteScalar(), "").Trim
                    Finally
                        cmBG.Connection.Close()
                    End Try
                End If

                Return xBG.Replace(vbCrLf, "<br />")

            Catch ex As Exception
                Return "<font color=red>ERREUR loading " & ConfigurationManager.AppSettings("bgtempdir") & " : " & ex.Message & "</font>"
            End Try
        End Get
        Set(ByVal value As String)
            xBG = value
        End Set
    End Property
    ''' <summary>
    ''' Nothing means not loaded yet, unlike "", which means loaded and empty.
    ''' </summary>
    Protected xBG As String = Nothing


    ''' <summary>
    ''' 1 (the default) marks a pending registration and 0 an accepted one. Save treats a change
    ''' from 1 to 0 as acceptance, and GetInscriptionText names the accepting GM only when the value
    ''' is 0.
    ''' </summary>
    Public Property [New]() As Byte
        Get
            Return xNew
        End Get
        Set(ByVal value As Byte)
            xNew = value
        End Set
    End Property
    Protected xNew As Byte = 1

    Private xIsBlocked As Boolean = False

    Public Property IsBlocked() As Boolean
        Get
            Return xIsBlocked
        End Get
        Set(ByVal value As Boolean)
            xIsBlocked = value
        End Set
    End Property

    Private xbGarvadexAware As Boolean = False
    Public Property bGarvadexAware() As Boolean
        Get
            Return xbGarvadexAware
        End Get
        Set(ByVal value As Boolean)
            xbGarvadexAware = value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to the moment the object is built, so a new registration is saved with that time as
    ''' datesend unless changed.
    ''' </summary>
    Protected xDateCreated As DateTime = DateTime.Now

    Public Property DateCreated() As DateTime
        Get
            Return xDateCreated
        End Get
        Set(ByVal value As DateTime)
            If xDateCreated <> value Then
                xDateCreated = value
                xIsSaved = False
            End If
        End Set
    End Property
#End Region


#Region "FONCTION STATIC DE LECTURE D'INSCRIPTION"
    ''' <summary>
    ''' Returns Nothing when no row matches. If several rows share the email, the loop overwrites
    ''' result and the last row wins; GetFromLogin and GetFromIndex follow the same pattern.
    ''' </summary>
    Public Shared Function GetFromEmail(ByVal Email As String) As CInscription
        Dim result As CInscription = Nothing
        Dim cnC As New CBaseClass
        Dim dsTmp As New DataSet
        Dim daTmp As New SqlDataAdapter(SQL_SELECT & " WHERE [Email] = @Email", cnC.CnGarvadex)
        daTmp.SelectCommand.Parameters.AddWithValue("@Email", Email)
        daTmp.Fill(dsTmp)

        For Each r As DataRow In dsTmp.Tables(0).Rows
            result = GetFromDataRow(r)
        Next

        Return result
    End Function

    Public Shared Function GetFromLogin(ByVal Compte As String) As CInscription
        Dim result As CInscription = Nothing
        Dim cnC As New CBaseClass
        Dim dsTmp As New DataSet
        Dim daTmp As New SqlDataAdapter(SQL_SELECT & " WHERE [compte] = @compte", cnC.CnGarvadex)
        daTmp.SelectCommand.Parameters.AddWithValue("@compte", Compte)
        daTmp.Fill(dsTmp)

        For Each r As DataRow In dsTmp.Tables(0).Rows
            result = GetFromDataRow(r)
        Next

        Return result
    End Function


    Public Shared Function GetFromIndex(ByVal Index As Integer) As CInscription
        Dim result As CInscription = Nothing
        Dim cnC As New CBaseClass
        Dim dsTmp As New DataSet
        Dim daTmp As New SqlDataAdapter(SQL_SELECT & " WHERE [Index] = @Index", cnC.CnGarvadex)
        daTmp.SelectCommand.Parameters.AddWithValue("@Index", Index)
        daTmp.Fill(dsTmp)

        For Each r As DataRow In dsTmp.Tables(0).Rows
            result = GetFromDataRow(r)
        Next

        Return result
    End Function


    Public Shared Function GetInscriptions(ByVal OrderByField As String) As CInscription()
        Dim cn As New CBaseClass
        Dim i As Integer = 0

        ' Removes every character other than word characters, square brackets, whitespace, commas
        ' and dots, and turns Nothing into "". For example "[nom] DESC, age" passes unchanged and
        ' "nom'" becomes "nom".
        Dim safeOrderBy As String = System.Text.RegularExpressions.Regex.Replace(If(OrderByField, ""), "[^\w\[\]\s,\.]", "")

        Dim ds As New DataSet
        Dim da As New SqlDataAdapter(SQL_SELECT & " ORDER BY " & safeOrderBy, cn.CnGarvadex)
        da.Fill(ds)

        ' The array's upper bound is Count - 1, so zero rows gives Result(-1), an empty array, and
        ' the loop then does nothing.
        Dim Result(ds.Tables(0).Rows.Count - 1) As CInscription

        For Each r As DataRow In ds.Tables(0).Rows
            Result(i) = GetFromDataRow(r)
            i += 1
        Next

        Return Result
    End Function

    ''' <summary>
    ''' The HTML mail goes out before the row is deleted, so if sending throws, the registration
    ''' stays in the table.
    ''' </summary>
    Public Sub RefuseAccount(ByVal Reason As String)
        Dim message As String = "<b> -= Refus d'inscription =- </b><br /><br />" & _
                                "Votre demande d'inscription à été <u>refusé</u> pour les raisons suivantes : <br /><hr><br />" & _
                                Reason & "<br /><hr><br />" & _
                                "Nous vous conseillons d'être plus attentif aux demandes et de réessayer votre inscription.<br /><br />" & _
                                "Cordialement Vôtre<br />" & _
                                "<i>L'Équipe de Garvadex</i>"

        Dim cmail As New CMail()
        cmail.Send(Me.Email, "Refus d'inscription", message, True)
        Me.Delete("")
    End Sub

    ''' <summary>
    ''' Starts from an empty array (upper bound -1) and grows it by one slot per row with ReDim
    ''' Preserve, so an empty table returns an empty array.
    ''' </summary>
    Public Function GetInscIndex() As Integer()
        Dim cn As New CBaseClass
        Dim c As New SqlCommand
        Dim result(-1) As Integer
        c.CommandText = "SELECT [INDEX] from insc"
        c.Connection = cn.CnGarvadex
        c.Connection.Open()
        Dim d As SqlDataReader = c.ExecuteReader
        While d.Read
            ReDim Preserve result(UBound(result) + 1)
            result(UBound(result)) = CInt(d(0))
        End While
        d.Close()
        c.Connection.Close()
        Return result
    End Function

    ''' <summary>
    ''' Returns the highest index. On an empty table Max gives NULL, and CInt of DBNull throws
    ''' InvalidCastException.
    ''' </summary>
    Public Shared Function GetLastInscID() As Integer
        Dim Cn As New CBaseClass
        Dim c As New SqlCommand
        Dim Cn2 As New CBaseClass
        c.CommandText = "SELECT Max([INDEX]) from insc"
        c.Connection = Cn.CnGarvadex
        c.Connection.Open()
        Dim id As Integer = CInt(c.ExecuteScalar)
        c.Connection.Close()
        Return id
    End Function

    ''' <summary>
    ''' Opens its own connection, delegates to the overload that needs an open one, and closes it
    ''' afterwards.
    ''' </summary>
    Public Shared Function GetPersoRace(ByVal LoginID As Integer) As CPersonnage
        Dim cn As New CBaseClass
        cn.CnGarvadex.Open()
        Dim result As CPersonnage = GetPersoRace(LoginID, cn.CnGarvadex)
        cn.CnGarvadex.Close()
        Return result
    End Function

    ''' <summary>
    ''' Expects CnxOpen to be open already; it closes only its reader and leaves the connection for
    ''' the caller.
    ''' </summary>
    Public Shared Function GetPersoRace(ByVal LoginID As Integer, ByVal CnxOpen As SqlConnection) As CPersonnage
        Dim result As New CPersonnage
        Dim c As New SqlCommand("SELECT Perso, Race, Compte from insc WHERE [Index] = " & LoginID, CnxOpen)
        Dim d As SqlDataReader = c.ExecuteReader
        Dim compte As String = ""
        While d.Read
            result.Race = CType(CInt(d("Race")), CPersonnage.RaceID)
            result.Personnage = String.Concat(d("Perso"), "").Trim
            compte = CStr(d("Compte"))
        End While
        d.Close()
        ' Falls back to the login account name when the stored character name is blank or null.
        If result.Personnage = "" Then result.Personnage = compte
        Return result
    End Function
#End Region


#Region "FONCTION STATIC SUR UN JOUEUR"
    ''' <summary>
    ''' True when one or more rows hold this account name. The DBNull branch only guards the scalar,
    ''' since COUNT wrapped in isnull yields a number.
    ''' </summary>
    Public Shared Function CompteExiste(ByVal Compte As String) As Boolean
        Dim cn As New CBaseClass
        Dim cm As New SqlCommand("SELECT isnull(COUNT(*),0) FROM insc WHERE Compte = @Compte", cn.CnGarvadex)
        cm.Parameters.AddWithValue("@Compte", Compte)
        cm.Connection.Open()
        Dim result As Object = cm.ExecuteScalar()
        cm.Connection.Close()

        If result Is DBNull.Value Then
            Return False
        ElseIf CInt(result) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

    ''' <summary>
    ''' Level 6 and above gets full identity details; levels 4 and 5 get location, contact, age and
    ''' date; anything lower gets only email and date. In the answers loop, answers with nanswer
    ''' &gt; 0 print as multiple choice with OK or ERREUR. The first answer with nanswer &lt;= 0
    ''' opens the development section once and resets numbering, so answers with nanswer values 3,
    ''' 1, 0, 0 are numbered 1, 2 under choices, then 1, 2 under development. This relies on
    ''' multiple-choice answers coming first.
    ''' </summary>
    Public Function GetInscriptionText(ByVal gmPlevel As Integer) As String
        Dim Answers As CAnswer() = CAnswer.GetAnswers(Me.Index)
        Dim qNumber As Integer
        Dim result As String = ""
        ' Any Sexe value other than "masculin" (case-insensitive) is shown as Féminin.
        If gmPlevel >= 6 Then
            result &= "Prénom : " & HttpUtility.HtmlEncode(xPrenom) & "<br />" & _
                            "Nom : " & HttpUtility.HtmlEncode(xNom) & "<br />" & _
                            "Sexe : " & IIf(xSexe.ToLower = "masculin", "Masculin", "Féminin") & "<br />" & _
                            "Location : " & HttpUtility.HtmlEncode(Ville) & ", " & HttpUtility.HtmlEncode(xPays) & "<br />" & _
                            "Communication : " & HttpUtility.HtmlEncode(Communication) & "<br />" & _
                            "Courriel : " & HttpUtility.HtmlEncode(Email) & "<br />" & _
                            "Age : " & Age & "<br />" & _
                            "Date d'envoie : " & DateCreated.ToString
            ' Only accepted registrations name the GM, looked up from GMID through
            ' CGM.GetNickName.
            If [New] = 0 Then
                result += "<br />Accepté par : " & CGM.GetNickName(GMID)
            End If
        ElseIf gmPlevel < 6 And gmPlevel >= 4 Then
            result += "<br />Location : " & HttpUtility.HtmlEncode(Ville) & ", " & HttpUtility.HtmlEncode(Pays) & "<br />" & _
                          "Communication : " & HttpUtility.HtmlEncode(Communication) & "<br />" & _
                          "Courriel : " & HttpUtility.HtmlEncode(Email) & "<br />" & _
                          "Age : " & Age & "<br />" & _
                          "Date d'envoie : " & DateCreated.ToString
            If [New] = 0 Then
                result += "<br />Accepté par : " & CGM.GetNickName(GMID)
            End If

        Else
            result += "<br />Courriel : " & HttpUtility.HtmlEncode(Email) & "<br />" & _
                        "Date d'envoie : " & DateCreated.ToString
            If [New] = 0 Then
                result += "<br />Accepté par : " & CGM.GetNickName(GMID)
            End If
        End If
        result += "<font size=2><br /><br /><u>Questions à choix multiple</u><br />"
        Dim qMultiple As Boolean = True
        Dim qDevelop As Boolean = False

        qNumber = 1
        For Each ans As CAnswer In Answers
            If ans.nanswer > 0 Then
                qMultiple = True
            Else
                qMultiple = False
            End If

            If qMultiple = False And qDevelop = False Then
                qNumber = 1
                result += "<br /><u>Questions à développement</u><br />"
                qDevelop = True
            End If

            If qMultiple Then
                result &= "<b>" & qNumber & ".</b><i> " & ans.cquestion & "</i><br />" & _
                        IIf(ans.IsGood, "<font color=green>OK</font>", "<font color=red>ERREUR</font>") & "<br />"
            End If

            If qDevelop = True Then
                result &= "<b>" & qNumber & ".</b><i> " & ans.cquestion & "</i><br />" & _
                          HttpUtility.HtmlEncode(ans.canswer.Replace("''", "'")) & "<br />"
            End If

            qNumber += 1
        Next

        ' Parses as (Perso = "") = False, so the character block needs a non-empty Perso and a
        ' race other than None.
        If Me.Perso = "" = False And Me.Race > RaceID.None Then
            result += "<br /><u>Personnage (inscription)</u><br />" & _
                                    HttpUtility.HtmlEncode(Me.Perso) & ", " & Me.RaceString & "<br />"
        End If

        ' Reading BG triggers the lazy load. When it succeeds, the raw xBG is encoded again, CRLF
        ' becomes <br />, and encoded "<br />" text is restored, because Save stores BG's output,
        ' which already contains <br /> tags. When the load fails, bgHtml keeps BG's error markup.
        Dim bgHtml As String = BG
        If xBG IsNot Nothing Then
            bgHtml = HttpUtility.HtmlEncode(xBG).Replace(vbCrLf, "<br />").Replace("&lt;br /&gt;", "<br />")
        End If

        result += "<br /><u>Background</u><br />" & _
                            bgHtml & "<br /><br /></font>" & _
                            "<a href=""dossier.aspx?ID=" & xIndex & """>Voir Dossier</a>"

        Return result
    End Function

    Public Sub SendMail(ByVal sujet As String, ByVal message As String)
        Dim mail As New CMail()
        mail.Send(xEmail, sujet, message, True)
    End Sub

#Region "FONCTION STATIC DE LECTURE D'INSCRIPTION"
    ''' <summary>
    ''' Reads the SQL_SELECT columns. Nullable text columns go through String.Concat so DBNull
    ''' becomes "". The CStr, CByte, CBool and CDate conversions throw on DBNull, and a null age
    ''' becomes "", which CInt rejects. xBG is left Nothing so the background loads only when
    ''' needed. The method ends with the same ClearCacheAfterSave call that Save makes after
    ''' writing.
    ''' </summary>
    Public Shared Function GetFromDataRow(ByVal r As DataRow) As CInscription
        Dim result As New CInscription

        result.xIndex = CInt(r("index"))
        result.xPrenom = String.Concat(r("prenom"), "")
        result.xNom = String.Concat(r("nom"), "")
        result.xAge = CInt(String.Concat(r("age"), ""))
        result.xEmail = String.Concat(r("email"), "")
        result.xCommunication = String.Concat(r("comm"), "")
        result.xPays = String.Concat(r("pays"), "")
        result.xVille = CStr(r("ville"))
        result.xSexe = CStr(r("sexe"))
        result.xCompte = CStr(r("compte"))
        result.xPassword = CStr(r("pass"))
        result.xNew = CByte(r("new"))
        result.xIsBlocked = CBool(r("isblocked"))
        result.xDateCreated = CDate(r("datesend"))
        result.xPerso = String.Concat(r("perso"), "")
        result.xRace = CType(r("race"), RaceID)
        result.xGMID = CInt(r("GMID"))
        result.xbGarvadexAware = CBool(r("bGarvadexAware"))

        result.ClearCacheAfterSave()
        Return result
    End Function
#End Region


    ''' <summary>
    ''' Order matters: the stored row is reloaded before the update runs, the parameters are bound,
    ''' the SQL executes, then the account side effects compare the reloaded values with the new
    ''' ones. Finally the insert-only mail is sent and the index assigned.
    ''' </summary>
    Public Overloads Sub Save(ByVal clogin As String, ByVal creason As String)
        Dim cn As New CBaseClass
        Dim c As New SqlCommand
        Dim CurrentIns As CInscription = Nothing
        c.Connection = cn.CnGarvadex

        If IsNew Then
            c.CommandText = SQL_INSERT
        Else
            c.CommandText = SQL_UPDATE
            ' Must be read before ExecuteNonQuery; otherwise the comparisons below would see the
            ' new values and no transition would ever be detected.
            CurrentIns = CInscription.GetFromIndex(xIndex)
            c.Parameters.AddWithValue("@index", xIndex)
        End If

        c.Parameters.AddWithValue("@prenom", xPrenom)
        c.Parameters.AddWithValue("@nom", xNom)
        c.Parameters.AddWithValue("@age", xAge)
        c.Parameters.AddWithValue("@pays", xPays)
        c.Parameters.AddWithValue("@ville", xVille)
        c.Parameters.AddWithValue("@email", xEmail)
        c.Parameters.AddWithValue("@comm", xCommunication)
        c.Parameters.AddWithValue("@sexe", xSexe)
        c.Parameters.AddWithValue("@compte", xCompte)
        c.Parameters.AddWithValue("@pass", xPassword)
        c.Parameters.AddWithValue("@new", [New])
        c.Parameters.AddWithValue("@IsBlocked", IsBlocked)
        c.Parameters.AddWithValue("@datesend", DateCreated)
        c.Parameters.AddWithValue("@race", xRace)
        ' String.Concat turns a Nothing xPerso into "", so the parameter always has a string.
        c.Parameters.AddWithValue("@perso", String.Concat(xPerso, ""))
        c.Parameters.AddWithValue("@gmid", xGMID)
        ' BG is read for its lazy load. For an unsaved object it queries index 0, finds no row and
        ' caches "". The value written is BG's output with CRLF already turned into <br />. If the
        ' load failed, xBG is still Nothing and the throw keeps the error markup out of
        ' cbackground.
        Dim bgValue As String = BG
        If xBG Is Nothing Then Throw New InvalidOperationException("Background non chargé pour l'inscription " & xIndex)
        c.Parameters.AddWithValue("@cbackground", bgValue)
        c.Parameters.AddWithValue("@bGarvadexAware", Me.bGarvadexAware)

        ' Holds the new identity only after an insert; an update leaves it Nothing.
        Dim newIndex As Object = Nothing
        c.Connection.Open()
        Try
            If IsNew Then
                newIndex = c.ExecuteScalar()
            Else
                c.ExecuteNonQuery()
            End If
        Finally
            c.Connection.Close()
        End Try

#Region "CRÉATION DU COMPTE SI IL FAUT"
        ' CurrentIns is Nothing for inserts, so the three account blocks below run only on
        ' updates.
        Dim cSphere As New CSphereAccount()
        ' Création du compte si [New] passe de 1 à 0
        If Not CurrentIns Is Nothing AndAlso CurrentIns.[New] = 1 AndAlso Me.[New] = 0 Then
            Dim sMessage As String = "<b> -= Acceptation d'inscription =- </b><br /><br />" & _
                                    "Bienvenue sur Garvadex " & HttpUtility.HtmlEncode(Me.Prenom) & " " & HttpUtility.HtmlEncode(Me.Nom) & " !<br />" & _
                                    "Votre demande d'inscription est acceptée et votre compte en jeu sera crée d'ici 30 minutes." & _
                                    IIf(creason = "", "", "<br /><hr>Notes du GM : <br /><br />" & creason & "<br /><hr><br />") & _
                                    "<br /><br />" & _
                                    "Cordialement Vôtre<br />" & _
                                    "<i>L'Équipe de Garvadex</i>"
            cSphere.CreateAccount(Me.Compte, Me.Password, CStr(1))
            Dim mail As New CMail()
            mail.Send(Me.Email, "Confirmation d'inscription", sMessage, True)
        End If

        ' Pushes the password to the game account only for accepted registrations, and only when
        ' it differs from the stored one.
        If Not CurrentIns Is Nothing AndAlso Me.Password <> CurrentIns.Password AndAlso Me.[New] = 0 Then
            cSphere.SetPassword(Me.Compte, Me.Password)
        End If

        ' Mirrors a change in IsBlocked onto the game account state, again only once the
        ' registration is accepted.
        If Not CurrentIns Is Nothing AndAlso Me.IsBlocked <> CurrentIns.IsBlocked AndAlso Me.[New] = 0 Then
            cSphere.SetAccountState(Me.Compte, IsBlocked, False, 1)
        End If

#End Region

        ' Sends a plain-text confirmation mail (last argument False). It then takes the identity
        ' returned by the insert and clears xIsNew so the next Save takes the update branch.
        If xIsNew Then
            Dim Message As String = " -= Confirmation d'inscription =- " & vbCrLf & vbCrLf & _
                                          "Bienvenue sur Garvadex " & Me.Prenom & " " & Me.Nom & " !" & vbCrLf & _
                                          "Votre demande d'inscription à été ajouté dans notre base de donnée et vous receverez une réponse concernant votre inscription dans les plus bref délai." & vbCrLf & _
                                          "Pour l'instant, nous vous conseillons de bien lire le site afin d'être prêt à nous joindre." & vbCrLf & vbCrLf & _
                                          "Cordialement Vôtre, " & vbCrLf & _
                                          "L'Équipe de Garvadex"
            Dim cmail As New CMail()
            cmail.Send(Me.Email, "Confirmation d'inscription", Message, False)

            xIndex = CInt(newIndex)
            xIsNew = False
        End If

        ClearCacheAfterSave()
    End Sub


    ''' <summary>
    ''' An empty reason leaves the GM notes out of the acceptance mail.
    ''' </summary>
    Public Overrides Sub Save(ByVal clogin As String)
        Save(clogin, "")
    End Sub


    ''' <summary>
    ''' Deletes by the current Index; clogin is not used, and no game account is touched.
    ''' </summary>
    Public Overrides Sub Delete(ByVal clogin As String)
        Dim c As New SqlCommand
        Dim cn As New CBaseClass
        c.CommandText = "DELETE insc WHERE [index] = " & Index
        c.Connection = cn.CnGarvadex
        c.Connection.Open()
        c.ExecuteNonQuery()
        c.Connection.Close()
    End Sub

End Class
