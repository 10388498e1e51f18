Imports System.Data.sqlclient
Imports System.Configuration
Imports System.Web.Security


''' <summary>
''' Sends account changes to the SphereAccounts web service. When a direct call fails, the change is
''' queued in the AccountsUpdate table, and the queue is replayed by _RefreshAccount after the next
''' successful call.
''' </summary>
Public Class CSphereAccount
    ''' <summary>
    ''' Every service call goes through this single proxy, whose Url the constructor reads from the
    ''' SphereAccounts.sphere app setting.
    ''' </summary>
    Private S As New SphereAccounts.Service1

    Public Sub New()
        S.Url = ConfigurationManager.AppSettings("SphereAccounts.sphere")
    End Sub

    ''' <summary>
    ''' Modifie le mot de passe d'un compte SphereAccount
    ''' </summary>
    ''' <param name="Login">Login du compte</param>
    ''' <param name="password">Nouveau mot de passe, le mot de passe sera stocker en md5, nul pour utiliser sa propre numérotation (NITRO, LightPl...)</param>
    Public Sub SetPassword(ByVal Login As String, ByVal password As String)
        ' A non-Nothing password with plevel left as Nothing makes Modify take the SetPassword
        ' branch, provided the login is not empty.
        Modify(Login, password)
    End Sub

    ''' <summary>
    ''' Modifie l'état d'un compte SphereAccount
    ''' </summary>
    ''' <param name="login">Login du compte</param>
    ''' <param name="isblocked">Etat du compte, nul pour utiliser sa propre numérotation (NITRO, LightPl...)</param>   
    ''' <param name="plevel">Nouveau niveau du compte, nul pour utiliser sa propre numérotation</param>
    Public Sub SetAccountState(ByVal login, ByVal isblocked, Optional ByVal isjailed = False, Optional ByVal plevel = Nothing)
        ' Passing Nothing as the password is what routes Modify to the service's SetAccountState.
        ' The untyped values are converted to String by Modify's signature, so True travels as
        ' "True".
        Modify(login, Nothing, isblocked, isjailed, plevel)
    End Sub

    ''' <summary>
    ''' Créer un compte SphereAccount
    ''' </summary>
    ''' <param name="login">Login du compte</param>
    ''' <param name="password">Mot de passe, le mot de passe sera stocker en md5, nul pour utiliser sa propre numérotation (NITRO, LightPl...)</param>
    ''' <param name="plevel">Niveau du compte, nul pour utiliser sa propre numérotation (NITRO, LightPl...) </param>
    Public Sub CreateAccount(ByVal login As String, ByVal password As String, ByVal plevel As String)
        ' If plevel is Nothing, Modify falls into the SetPassword branch instead of creating the
        ' account.
        Modify(login, password, Nothing, Nothing, plevel)
    End Sub

    ''' <summary>
    ''' Decides which service call to make from which arguments are Nothing. A failed call is mailed
    ''' to the admin address and queued in AccountsUpdate; a successful call triggers a replay of
    ''' earlier queued changes.
    ''' </summary>
    Private Sub Modify(ByVal login As String, ByVal password As String, Optional ByVal isblocked As String = Nothing, Optional ByVal isjailed As String = Nothing, Optional ByVal plevel As String = Nothing)

        Dim Mail As New CMail
        Mail.Send("admin@mail.example", "Test", S.Url, True)

        If Not (password Is Nothing) Then
            ' The password is hashed to lowercase MD5 hex before both the service call and the
            ' queue. Values replayed from AccountsUpdate are therefore already hashed and are not
            ' hashed again. Because an empty password hashes to a non-empty string, the <> ""
            ' tests below only filter out an empty login.
            password = System.Web.Security.FormsAuthentication.HashPasswordForStoringInConfigFile(password, "md5").ToLower()
        End If

        Dim success As Boolean = True
        Try
            Try
                ' An empty login with a password matches no branch, so nothing is sent, yet
                ' success stays True and the queue is still replayed.
                If password Is Nothing Then
                    S.SetAccountState(login, isblocked, isjailed, plevel)
                ElseIf (login <> "") And (password <> "") And (plevel Is Nothing) Then
                    S.SetPassword(login, password)
                ElseIf (login <> "") And (password <> "") And (Not plevel Is Nothing) Then
                    S.CreateAccount(login, password, plevel)
                End If

            Catch ex As Exception
                Dim Mail2 As New CMail()
                Mail2.Send("admin@mail.example", "Erreur d'inscription #1", "Erreur sur serveur " & S.Url & ".<br />" & ex.ToString, True)
                success = False
            End Try
            If (success) Then
                ' Queued changes are replayed only after a direct call has just worked.
                _RefreshAccount()
            Else
                _CacheChange(login, password, isblocked, isjailed, plevel)
            End If
        Catch ex As Exception
            Dim Mail3 As New CMail()
            Mail3.Send("admin@mail.example", "Erreur d'inscription #2", "Erreur sur serveur." & "<br />" & ex.ToString, True)
            _CacheChange(login, password, isblocked, isjailed, plevel)
        End Try
    End Sub

    ''' <summary>
    ''' Replays every queued AccountsUpdate row with the same branch rules as Modify. Rows that went
    ''' through are deleted; rows that failed stay queued and are mailed about. Returns False if any
    ''' row or the whole pass failed.
    ''' </summary>
    Public Function _RefreshAccount() As Boolean
        Dim success As Boolean = True
        Dim sqlcmd As SqlCommand = Nothing
        Dim sqlreader As SqlDataReader = Nothing
        Try
            Dim mysql As New CBaseMysql
            Dim ArUpdated As New ArrayList
            Dim BaseGarvadex As New CBaseClass
            sqlcmd = New SqlCommand("SELECT ID, Login, Password, IsBlocked, IsJailed, Plevel FROM AccountsUpdate", BaseGarvadex.CnGarvadex)
            sqlcmd.Connection.Open()
            sqlreader = sqlcmd.ExecuteReader
            While sqlreader.Read
                Try
                    Dim iID As Integer
                    Dim sLogin, sPassword, sIsBlocked, sIsJailed, sPlevel As String

                    iID = sqlreader.Item(0)
                    sLogin = sqlreader.Item(1)

                    ' A NULL column becomes Nothing, so a row with no password follows the
                    ' SetAccountState branch, as Modify would.
                    If sqlreader.Item(2) Is DBNull.Value Then
                        sPassword = Nothing
                    Else
                        sPassword = sqlreader.Item(2)
                    End If

                    If sqlreader.Item(3) Is DBNull.Value Then
                        sIsBlocked = Nothing
                    Else
                        sIsBlocked = sqlreader.Item(3)
                    End If

                    If sqlreader.Item(4) Is DBNull.Value Then
                        sIsJailed = Nothing
                    Else
                        sIsJailed = sqlreader.Item(4)
                    End If

                    If sqlreader.Item(5) Is DBNull.Value Then
                        sPlevel = Nothing
                    Else
                        sPlevel = sqlreader.Item(5)
                    End If

                    If sPassword Is Nothing Then
                        S.SetAccountState(sLogin, sIsBlocked, sIsJailed, sPlevel)
                    ElseIf (sLogin <> "") And (sPassword <> "") And (sPlevel Is Nothing) Then
                        S.SetPassword(sLogin, sPassword)
                    ElseIf (sLogin <> "") And (sPassword <> "") And (Not sPlevel Is Nothing) Then
                        S.CreateAccount(sLogin, sPassword, sPlevel)
                    End If

                    ' Only rows whose service call did not throw are recorded for deletion.
                    ArUpdated.Add(iID)
                Catch ex As Exception
                    Dim Mail As New CMail()
                    Mail.Send("admin@mail.example", "Erreur refresh insc #3", "Erreur sur serveur " & S.Url & ".<br />" & ex.ToString, True)
                    success = False
                End Try
            End While
            ' The reader must be closed before the DELETE can run on the same connection, which is
            ' still open.
            sqlreader.Close()
            If ArUpdated.Count > 0 Then
                ' Whatever string mysql.Implode builds from the collected IDs is placed inside IN
                ' (...), and an empty string skips the DELETE.
                Dim imploded As String = mysql.Implode(",", ArUpdated)
                If (imploded <> "") Then
                    sqlcmd.CommandText = "DELETE FROM AccountsUpdate WHERE ID IN (" & imploded & ")"
                    sqlcmd.ExecuteNonQuery()
                End If
            End If
        Catch ex As Exception
            Dim Mail As New CMail()
            Mail.Send("admin@mail.example", "Erreur refresh insc #4", "Erreur sur serveur " & S.Url & ".<br />" & ex.ToString, True)
            success = False
        Finally
            ' Runs on every path, so the connection is closed even when the read or the DELETE
            ' throws.
            If sqlreader IsNot Nothing Then sqlreader.Close()
            If sqlcmd IsNot Nothing Then sqlcmd.Connection.Close()
        End Try

        Return success
    End Function


    ''' <summary>
    ''' Sauvegarde une modification de compte, jusqu'à validation de l'action par le staff
    ''' </summary>
    Private Sub _CacheChange(ByVal login As String, ByVal password As String, ByVal isblocked As String, ByVal isjailed As String, ByVal plevel As String)
        ' Writes one pending change to AccountsUpdate; each Nothing argument becomes a NULL
        ' column, which _RefreshAccount turns back into Nothing. The string flags go through CBool
        ' and plevel through CInt, so "True" is stored as 1 and a non-numeric plevel throws before
        ' the insert.
        Dim BaseGarvadex As New CBaseClass
        Dim sqlcmd As New SqlCommand("INSERT INTO AccountsUpdate (Login, Password, IsBlocked, IsJailed, Plevel) VALUES (@Login, @Password, @IsBlocked, @IsJailed, @Plevel)", BaseGarvadex.CnGarvadex)
        sqlcmd.Parameters.AddWithValue("@login", login)
        If password Is Nothing Then
            sqlcmd.Parameters.AddWithValue("@password", DBNull.Value)
        Else
            sqlcmd.Parameters.AddWithValue("@password", password)
        End If

        If isblocked Is Nothing Then
            sqlcmd.Parameters.AddWithValue("@IsBlocked", DBNull.Value)
        Else
            sqlcmd.Parameters.AddWithValue("@IsBlocked", CBool(isblocked))
        End If

        If isjailed Is Nothing Then
            sqlcmd.Parameters.AddWithValue("@IsJailed", DBNull.Value)
        Else
            sqlcmd.Parameters.AddWithValue("@IsJailed", CBool(isjailed))
        End If

        If plevel Is Nothing Then
            sqlcmd.Parameters.AddWithValue("@Plevel", DBNull.Value)
        Else
            sqlcmd.Parameters.AddWithValue("@Plevel", CInt(plevel))
        End If

        ' The Finally closes the connection even when the insert fails, and the exception still
        ' propagates to Modify.
        Try
            sqlcmd.Connection.Open()
            sqlcmd.ExecuteNonQuery()
        Finally
            sqlcmd.Connection.Close()
        End Try
    End Sub

End Class
