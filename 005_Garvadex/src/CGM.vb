Imports System.Data
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Configuration

''' <summary>
''' Maps rows of tblTeamMember to objects and back. The shared lookups run SQL_SELECT with a filter,
''' fill a DataSet and hand each row to GetFromDataRow, the one place fields are loaded from
''' columns. Save uses the inherited IsNew flag to choose between an insert and an update, and binds
''' every private field as a parameter. After an insert it stores the new identity in xIndex,
''' creates the account through CSphereAccount and mails the credentials. After an update it
''' compares the reloaded stored row against the object and forwards only changed state, access
''' level or password to CSphereAccount.
''' </summary>
Public Class CGM
    Inherits CBaseObj

    ''' <summary>
    ''' Callers append their WHERE clause straight after this text, which is why the constant ends
    ''' with a space after the table name.
    ''' </summary>
    Private Const SQL_SELECT As String = "SELECT PK_TeamMember, Nom, Prenom, NickName, DateEngager, PrivateEmail, PublicEmail, Sexe, Login, Password, " & _
                "FK_TeamType, IsDisabled, Mission, Pays FROM tblTeamMember "

    ''' <summary>
    ''' PK_TeamMember and DateEngager are left out, and Save appends a SCOPE_IDENTITY select to read
    ''' back the generated key.
    ''' </summary>
    Private Const SQL_INSERT As String = "INSERT INTO tblTeamMember ( Nom, Prenom, NickName, PrivateEmail, PublicEmail, Login, Password, Sexe, " & _
                "FK_TeamType, Mission, Pays, IsDisabled) VALUES (@Nom, @Prenom, @NickName, @PrivateEmail, @PublicEmail, @Login, @Password, @Sexe, " & _
                "@FK_TeamType, @Mission, @Pays, @IsDisabled)"

    ''' <summary>
    ''' Login is not in this SET list, so after the first insert a changed Login property is never
    ''' written back.
    ''' </summary>
    Private Const SQL_UPDATE As String = "UPDATE tblTeamMember SET Nom = @Nom, Prenom = @Prenom, NickName = @Nickname, PrivateEmail = @PrivateEmail, " & _
                "PublicEmail = @PublicEmail, Sexe = @Sexe, FK_TeamType = @FK_TeamType, Mission = @Mission, Pays = @Pays, " & _
                "IsDisabled = @IsDisabled, Password = @Password WHERE PK_TeamMember = @PK_TeamMember"

    ''' <summary>
    ''' Stays 0 until GetFromDataRow loads a row or Save assigns the identity after an insert; Index
    ''' has no setter.
    ''' </summary>
    Private xIndex As Integer = 0
    Private xNom, xPrenom, xNickName, xPrivateEmail, xPublicEmail, xLogin, xPassword, xSexe As String
    Private xFK_TeamType As Integer
    Private xIsDisabled As Boolean = False
    Private xMission, xPays As String


    Public ReadOnly Property Index() As Integer
        Get
            Return xIndex
        End Get
    End Property

    Public Property Nom() As String
        Get
            Return xNom
        End Get
        Set(ByVal Value As String)
            xNom = Value
        End Set
    End Property

    Public Property Prenom() As String
        Get
            Return xPrenom
        End Get
        Set(ByVal Value As String)
            xPrenom = Value
        End Set
    End Property

    Public Property NickName() As String
        Get
            Return xNickName
        End Get
        Set(ByVal Value As String)
            xNickName = Value
        End Set
    End Property

    Public Property PrivateEmail() As String
        Get
            Return xPrivateEmail
        End Get
        Set(ByVal Value As String)
            xPrivateEmail = Value
        End Set
    End Property

    Public Property PublicEmail() As String
        Get
            Return xPublicEmail
        End Get
        Set(ByVal Value As String)
            xPublicEmail = Value
        End Set
    End Property

    Public Property Login() As String
        Get
            Return xLogin
        End Get
        Set(ByVal Value As String)
            xLogin = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return xPassword
        End Get
        Set(ByVal Value As String)
            xPassword = Value
        End Set
    End Property

    Public Property Sexe() As String
        Get
            Return xSexe
        End Get
        Set(ByVal Value As String)
            xSexe = Value
        End Set
    End Property

    Public Property FK_TeamType() As Integer
        Get
            Return xFK_TeamType
        End Get
        Set(ByVal Value As Integer)
            xFK_TeamType = Value
            ' Clearing the cached level makes the next nPlevel read query tblTeamType for the new
            ' type.
            xnPLevel = 0
        End Set
    End Property

    Public Property IsDisabled() As Boolean
        Get
            Return xIsDisabled
        End Get
        Set(ByVal Value As Boolean)
            xIsDisabled = Value
        End Set
    End Property


    Public Property Mission() As String
        Get
            Return xMission
        End Get
        Set(ByVal Value As String)
            xMission = Value
        End Set
    End Property

    Public Property Pays() As String
        Get
            Return xPays
        End Get
        Set(ByVal Value As String)
            xPays = Value
        End Set
    End Property


    ''' <summary>
    ''' 0 means not loaded yet, so a stored access level of 0 is queried again on every read.
    ''' </summary>
    Private xnPLevel As Integer = 0
    Public ReadOnly Property nPlevel() As Integer
        Get
            If xnPLevel = 0 Then
                'get the tbl for this row's account type.
                Dim CnGarvadex As New CBaseClass()
                Dim CmdGetnPlevel As New SqlClient.SqlCommand
                With CmdGetnPlevel
                    .Connection = CnGarvadex.CnGarvadex
                    .Connection.Open()
                    .CommandText = "SELECT TeamType_InGameAccess FROM tblTeamType WHERE PK_TeamType = @PK_TeamType"
                    .Parameters.AddWithValue("@PK_TeamType", FK_TeamType)
                    ' ExecuteScalar returns the first column of the first row for this team type,
                    ' on a connection opened only for this read.
                    xnPLevel = .ExecuteScalar()
                    .Connection.Close()
                End With
            End If
            Return xnPLevel
        End Get
    End Property


    '##### LES MÉTHODES SHARED #####

    Public Shared Function GetFromIndex(ByVal Index As Integer) As CGM
        ' Returns Nothing when no row matches; if several match, the loop keeps the last one. Fill
        ' opens and closes the connection itself.
        Dim xGM As CGM = Nothing
        Dim dta As DataSet = New DataSet
        Dim CnGarvadex As New CBaseClass
        Dim daGarvadex As New SqlDataAdapter(SQL_SELECT & " WHERE PK_TeamMember = @PK_TeamMember", CnGarvadex.CnGarvadex)
        daGarvadex.SelectCommand.Parameters.AddWithValue("@PK_TeamMember", Index)
        daGarvadex.Fill(dta)
        For Each r As DataRow In dta.Tables(0).Rows
            xGM = GetFromDataRow(r)
        Next
        Return xGM
    End Function
    Public Shared Function GetFromNickName(ByVal NickName As String) As CGM
        ' Same pattern as GetFromIndex: Nothing when the nickname is absent, the last row when it
        ' is duplicated.
        Dim xGM As CGM = Nothing
        Dim dta As DataSet = New DataSet
        Dim CnGarvadex As New CBaseClass
        Dim daGarvadex As New SqlDataAdapter(SQL_SELECT & " WHERE NickName = @NickName", CnGarvadex.CnGarvadex)
        daGarvadex.SelectCommand.Parameters.AddWithValue("@NickName", NickName)
        daGarvadex.Fill(dta)
        For Each r As DataRow In dta.Tables(0).Rows
            xGM = GetFromDataRow(r)
        Next
        Return xGM
    End Function

    Public Shared Function GetFromLogin(ByVal Login As String) As CGM
        ' Same as the other lookups, matching on Login; CompteExiste runs the same filter as a
        ' count.
        Dim xGM As CGM = Nothing
        Dim dta As DataSet = New DataSet
        Dim CnGarvadex As New CBaseClass
        Dim daGarvadex As New SqlDataAdapter(SQL_SELECT & " WHERE Login = @Login", CnGarvadex.CnGarvadex)
        daGarvadex.SelectCommand.Parameters.AddWithValue("@Login", Login)
        daGarvadex.Fill(dta)
        For Each r As DataRow In dta.Tables(0).Rows
            xGM = GetFromDataRow(r)
        Next
        Return xGM
    End Function
    Public Shared Function GetActiveGMs() As CGM()
        Dim i As Integer = 0
        Dim dta As DataSet = New DataSet
        Dim CnGarvadex As New CBaseClass
        Dim daGarvadex As New SqlDataAdapter(SQL_SELECT & " WHERE IsDisabled = 0", CnGarvadex.CnGarvadex)
        daGarvadex.Fill(dta)
        ' The array is sized from the row count, so zero rows give an upper bound of -1 and an
        ' empty array, not Nothing.
        Dim xGM(dta.Tables(0).Rows.Count - 1) As CGM
        For Each r As DataRow In dta.Tables(0).Rows
            xGM(i) = GetFromDataRow(r)
            i = i + 1
        Next
        Return xGM
    End Function
    Public Shared Function GetGMs() As CGM()
        ' Same as GetActiveGMs but without the IsDisabled filter, so disabled members are
        ' included.
        Dim i As Integer = 0
        Dim dta As DataSet = New DataSet
        Dim CnGarvadex As New CBaseClass
        Dim daGarvadex As New SqlDataAdapter(SQL_SELECT, CnGarvadex.CnGarvadex)
        daGarvadex.Fill(dta)
        Dim xGM(dta.Tables(0).Rows.Count - 1) As CGM
        For Each r As DataRow In dta.Tables(0).Rows
            xGM(i) = GetFromDataRow(r)
            i = i + 1
        Next
        Return xGM
    End Function

    '##### LES CONSTRUCTEURS #####

    Public Sub New()
        MyBase.New()
    End Sub


    Public Shared Function GetFromDataRow(ByVal r As DataRow) As CGM
        Dim x As New CGM
        ' Appending "" turns DBNull into an empty string. The columns read without it (nickname,
        ' PrivateEmail, sexe, Login, password, FK_TeamType, IsDisabled) must not be null.
        x.xIndex = CInt(r("pk_teamMember") & "")
        x.xPrenom = r("prenom") & ""
        x.xNom = r("nom") & ""
        x.xNickName = r("nickname")
        x.xPrivateEmail = r("PrivateEmail")
        x.xPublicEmail = r("PublicEmail") & ""
        x.xSexe = r("sexe")
        x.xLogin = r("Login")
        x.xPassword = r("password")
        x.xFK_TeamType = r("FK_TeamType")
        x.xIsDisabled = r("IsDisabled")
        x.xMission = r("Mission") & ""
        x.xPays = r("pays") & ""
        ' Loaded objects end with the same call Save ends with.
        x.ClearCacheAfterSave()
        Return x
    End Function

    Private Sub SendConfirmByMail()
        ' vbCrLf inside a mail body doesn't send it with newline...
        ' need to send as HTML then...

        Dim newEmail As New MailMessage(ConfigurationManager.AppSettings("adminemail"), PrivateEmail)
        newEmail.Subject = "Bienvenue parmi l'équipe de Garvadex"
        newEmail.Priority = MailPriority.High
        newEmail.IsBodyHtml = True
        ' Each value is HTML-encoded so characters such as < or & in a name show as text in the
        ' HTML body.
        newEmail.Body = "<b> -= Confirmation d'admission =- </b><br /><br />Bienvenue parmi l'équipe " & _
                 System.Net.WebUtility.HtmlEncode(Me.Prenom) & " " & System.Net.WebUtility.HtmlEncode(Me.Nom) & " !<br /><br /><br /><u>Voici vos informations privées à apprendre.</u><br /><br />" & _
                  "Nom d'utilisateur (Ingame et section d'administration) : <b>" & System.Net.WebUtility.HtmlEncode(Me.Login) & "</b><br />" & _
                  "<b>Mot de passe : " & System.Net.WebUtility.HtmlEncode(Me.Password) & "</b><br />" & _
                  "Cordialement Vôtre<br /><i>L'Équipe de Garvadex</i>"

        Dim client As New SmtpClient(ConfigurationManager.AppSettings("smtpserver"))
        Try
            ' A failed send is swallowed; by then Save has already written the row and created the
            ' account.
            client.Send(newEmail)
        Catch ex As Exception
            ' t'es mort... (so basically... nothingn needed?)
        End Try
    End Sub

    Public Shared Function GetNickName(ByVal Index As Integer) As String
        ' Opens its own connection and delegates to the overload that expects one already open.
        Dim bse As New CBaseClass
        bse.CnGarvadex.Open()
        Dim strNickname As String = GetNickName(Index, bse.CnGarvadex)
        bse.CnGarvadex.Close()
        Return strNickname
    End Function

    Public Shared Function CompteExiste(ByVal nomcompte As String) As Boolean
        Dim CnGarvadex As New CBaseClass
        Dim CmdainsererInscription As New SqlCommand("SELECT COUNT(*) From tblTeamMember where Login = @Login", CnGarvadex.CnGarvadex)
        CmdainsererInscription.Parameters.AddWithValue("@Login", nomcompte)
        CnGarvadex.CnGarvadex.Open()
        Dim Exist As Integer
        Exist = CmdainsererInscription.ExecuteScalar()
        CnGarvadex.CnGarvadex.Close()
        ' The count converts to Boolean here, so any nonzero count, e.g. 2 duplicate logins,
        ' returns True.
        If Exist Then

            Return True
        End If
        Return False
    End Function
    Public Shared Function GetNickName(ByVal idx As Integer, ByVal CnxOpen As SqlClient.SqlConnection) As String

        ' The caller owns CnxOpen: it must already be open, and this function neither opens nor
        ' closes it.
        Dim CmdGetGMPk As New SqlClient.SqlCommand("SELECT [NickName] FROM [tblTeamMember] WHERE [PK_TeamMember] = @PK_TeamMember", CnxOpen)
        CmdGetGMPk.Parameters.AddWithValue("@PK_TeamMember", idx)
        Return CmdGetGMPk.ExecuteScalar()
    End Function
    Public Overrides Function ToString() As String
        Return xNickName
    End Function
    ''' <summary>
    ''' Builds an unsaved member from a registration. IsDisabled stays False and Mission stays
    ''' unset. Save must be called to insert the row.
    ''' </summary>
    Public Sub New(ByVal playerInsc As CInscription, ByVal newpassword As String, ByVal newnickname As String, ByVal teamTypeID As Integer)
        Dim bdd As New CBaseClass

        ' Any registration value starting with f or F gives "f"; everything else, such as "M" or
        ' "x", gives "m". playerInsc.Sexe must not be Nothing.
        If playerInsc.Sexe.ToLower.StartsWith("f") Then
            Sexe = "f"
        Else
            Sexe = "m"
        End If

        ' A nickname of "Zed" gives the login "ZedGM".
        Login = newnickname & "GM"
        Password = newpassword
        NickName = newnickname
        ' Setting this through the property also clears the cached access level.
        FK_TeamType = teamTypeID
        PrivateEmail = playerInsc.Email
        PublicEmail = ""
        Nom = playerInsc.Nom
        Prenom = playerInsc.Prenom
        Pays = playerInsc.Pays
    End Sub
    Public Overrides Sub Delete(ByVal clogin As String)
        'nothing for now
    End Sub
    Public Overrides Sub Save(ByVal clogin As String)
        Dim bdd As New CBaseClass
        Dim cmd As New SqlClient.SqlCommand("", bdd.CnGarvadex)
        Dim LastValues As CGM = Nothing
        If IsNew Then
            ' The appended SELECT makes ExecuteScalar return the new key; for an update
            ' ExecuteScalar returns no row and the result is ignored.
            cmd.CommandText = SQL_INSERT & "; SELECT CAST(SCOPE_IDENTITY() AS int)"
        Else
            ' Reloaded before the write so LastValues holds the stored state to compare against
            ' afterwards.
            LastValues = CGM.GetFromIndex(xIndex)
            cmd.CommandText = SQL_UPDATE
            cmd.Parameters.AddWithValue("@PK_TeamMember", xIndex)
        End If
        ' Appending "" turns Nothing into an empty string, so no parameter receives a null
        ' reference.
        cmd.Parameters.AddWithValue("@Nom", xNom & "")
        cmd.Parameters.AddWithValue("@Prenom", xPrenom & "")
        cmd.Parameters.AddWithValue("@NickName", xNickName & "")
        cmd.Parameters.AddWithValue("@PrivateEmail", xPrivateEmail & "")
        cmd.Parameters.AddWithValue("@PublicEmail", xPublicEmail & "")
        cmd.Parameters.AddWithValue("@Login", xLogin & "")
        cmd.Parameters.AddWithValue("@Password", xPassword & "")
        cmd.Parameters.AddWithValue("@Sexe", xSexe & "")
        cmd.Parameters.AddWithValue("@FK_TeamType", xFK_TeamType)
        cmd.Parameters.AddWithValue("@Mission", xMission & "")
        cmd.Parameters.AddWithValue("@Pays", xPays & "")
        cmd.Parameters.AddWithValue("@IsDisabled", xIsDisabled)
        'we need to create account and set proper things...
        Dim Srv As New CSphereAccount
        cmd.Connection.Open()
        Try
        Dim newId As Object = cmd.ExecuteScalar()

        If IsNew Then
            cmd.Parameters.Clear()
            xIndex = CInt(newId)
            ' xIndex is set before this call. nPlevel runs its own query on a separate connection.
            ' The account is created only after the insert succeeded.
            Srv.CreateAccount(Me.Login, Me.xPassword, Me.nPlevel)
            SendConfirmByMail()
        End If
        Finally
            ' Closes the connection even if the insert, account creation or mail step throws.
            cmd.Connection.Close()
        End Try

        If Not LastValues Is Nothing Then
            ' LastValues.nPlevel looks up the previously stored type's level. Disabling a member
            ' (False to True) or changing FK_TeamType to a type with another level triggers one
            ' SetAccountState call.
            If LastValues.IsDisabled <> IsDisabled OrElse LastValues.nPlevel <> nPlevel Then Srv.SetAccountState(Login, IsDisabled, False, nPlevel)
            ' Plain string comparison with the stored password; an unchanged password sends
            ' nothing.
            If LastValues.Password <> Password Then Srv.SetPassword(Login, Password)
        End If
        ClearCacheAfterSave()

    End Sub
End Class
