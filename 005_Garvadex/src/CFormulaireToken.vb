' Issues, checks, loads and deletes acceptance tokens in the FormulaireToken table. CreateToken
' reads the form and finds the registration matching the form's Compte. It then stores a
' 16-character random token tied to that registration and a team type, and mails the applicant a
' link carrying the token. TokenExist, GetFromToken and DeleteToken all look up rows by the exact
' token text, and GetFromToken fills this instance's read-only properties. Random characters come
' from a shared cryptographic generator, with rejection sampling so that each draw is uniform.
Imports System.Data.SqlClient
Imports System.Security.Cryptography

Public Class CFormulaireToken
    'Variables
    Protected _ID As Integer
    Protected _Token As String
    Protected _InscID As Integer
    Protected _TeamTypeID As Integer

    ''' <summary>
    ''' One cryptographic generator is shared by all instances, and RandomInt draws single bytes
    ''' from it.
    ''' </summary>
    Private Shared ReadOnly Rng As RandomNumberGenerator = RandomNumberGenerator.Create()

    'Propriétés
    Public ReadOnly Property ID() As Integer
        Get
            Return _ID
        End Get
    End Property

    Public ReadOnly Property InscID() As Integer
        Get
            Return _InscID
        End Get
    End Property

    Public ReadOnly Property TeamTypeID() As Integer
        Get
            Return _TeamTypeID
        End Get
    End Property

    Public ReadOnly Property Token() As String
        Get
            Return _Token
        End Get
    End Property

    'Méthodes
    Public Sub CreateToken(ByVal formID As Integer, ByVal teamtype As Integer, ByVal MyURL As String)

        Dim CnBase As CBaseClass = New CBaseClass()
        ' Goes from the form to the registration through the Compte login. The InscID stored with
        ' the token is the registration's Index.
        Dim f As Cformulaire = Cformulaire.GetFormulaire(formID)
        Dim I As CInscription = CInscription.GetFromLogin(f.Compte)
        Dim inscID As Integer = I.Index

        Dim tok As String = CreateRandomToken(16)
        Dim CMyCommand As New SqlCommand("INSERT INTO FormulaireToken (Token, InscID, TeamTypeID) VALUES (@Token, @InscID, @TeamTypeID)", CnBase.CnGarvadex)
        CMyCommand.Parameters.AddWithValue("@Token", tok)
        CMyCommand.Parameters.AddWithValue("@InscID", inscID)
        CMyCommand.Parameters.AddWithValue("@TeamTypeID", teamtype)
        'Ouvre la connection
        CnBase.CnGarvadex.Open()
        ' The Finally closes the connection even when the insert fails. The exception then ends
        ' the method, so no mail is sent.
        Try
            'renvoie nbr de champs touchés. > 0 = au moins 1 enregistrement
            CMyCommand.ExecuteNonQuery()
        Finally
            'Fermer la connection
            CnBase.CnGarvadex.Close()
        End Try

        ' The HTML body names the group for teamtype and embeds the token in a link built from
        ' MyURL. This works because CreateRandomToken emits only letters and digits.
        Dim Bodymsg As String = "Bonjour " & I.Prenom & " " & I.Nom & ", <br /><br />Ce message est pour vous aviser de votre acceptation dans l'équipe de Garvadex en tant que " & CGMGroup.GetGroupName(teamtype) & ".<br /><br />Vous devez maintenant remplir le dernier questionnaire qui activera automatiquement votre compte sur le site Web, et qui vous permettera d'avoir accès au panneau d'administration de Garvadex.<br /><br />Veuillez remplir le formulaire à cette adresse : <a href=""" & MyURL & "/AcceptForm.aspx?token=" & tok & """ /><br /><br />Ensuite, lorsque votre compte sera crée, consulter tout les ressources et manuel dans vos nouvelles sections du site Web à partir de la section ""Votre Compte""."
        Dim Titlemsg As String = "Bienvenue dans l'équipe de Garvadex !"

        I.SendMail(Titlemsg, Bodymsg)


    End Sub

    Sub DeleteToken(ByVal Token As String)
        Dim CnBase As CBaseClass = New CBaseClass()
        Dim CMyCommand As New SqlCommand("DELETE FormulaireToken where Token = @Token", CnBase.CnGarvadex)
        CMyCommand.Parameters.AddWithValue("@Token", Token)
        'Ouvre la connection
        CnBase.CnGarvadex.Open()
        'renvoie nbr de champs touchés. > 0 = au moins 1 enregistrement
        CMyCommand.ExecuteNonQuery()
        'Fermer la connection
        CnBase.CnGarvadex.Close()
    End Sub

    ''' <summary>
    ''' Returns True when at least one row holds exactly this token text.
    ''' </summary>
    Function TokenExist(ByVal T As String) As Boolean

        Dim compte As Integer = 0
        Dim CnBase As CBaseClass = New CBaseClass()
        Dim CMyCommand As New SqlCommand("SELECT COUNT(*) from FormulaireToken where Token = @Token", CnBase.CnGarvadex)
        CMyCommand.Parameters.AddWithValue("@Token", T)
        CnBase.CnGarvadex.Open()

        compte = CMyCommand.ExecuteScalar()

        CnBase.CnGarvadex.Close()

        If compte = 0 Then
            Return False 'n'existe pas
        End If
        Return True 'existe déjà


    End Function

    ''' <summary>
    ''' Copies the matching row into the backing fields. With no match the fields keep their
    ''' previous values, and with several matches the last row read wins.
    ''' </summary>
    Sub GetFromToken(ByVal t As String)

        Dim CnBase As CBaseClass = New CBaseClass()
        Dim CMyCommand As New SqlCommand("SELECT ID, Token, InscID, TeamTypeID from FormulaireToken where Token = @Token", CnBase.CnGarvadex)
        CMyCommand.Parameters.AddWithValue("@Token", t)
        CnBase.CnGarvadex.Open()
        Dim CReader As SqlDataReader = CMyCommand.ExecuteReader()
        While CReader.Read()
            _ID = CReader(0)
            _Token = CReader(1)
            _InscID = CReader(2)
            _TeamTypeID = CReader(3)
        End While
        CReader.Close()
        CnBase.CnGarvadex.Close()

    End Sub

    ''' <summary>
    ''' For each character, first picks a class with equal odds (upper case, lower case or digit),
    ''' then picks a uniform member of that class. For example, class 0 with a draw of 2 gives
    ''' Chr(67), which is 'C'.
    ''' </summary>
    Private Function CreateRandomToken(ByVal nbChar As Integer) As String
        Dim tok(nbChar - 1) As Char
        Dim type As Byte
        Dim MyChar As String
        For i As Byte = 0 To nbChar - 1 Step 1
            type = RandomInt(3)
            If type = 0 Then
                tok(i) = Chr(RandomInt(26) + 65)
                'majuscule
            ElseIf type = 1 Then
                tok(i) = Chr(RandomInt(26) + 97)
                'minuscule
            ElseIf type = 2 Then
                tok(i) = Chr(RandomInt(10) + 48)
                'chiffres
            End If
        Next

        MyChar = New String(tok)
        Return MyChar
    End Function

    ''' <summary>
    ''' Returns a uniform value from 0 to max - 1 by rejecting the top bytes that would bias the
    ''' modulo. For max = 26, 256 Mod 26 = 22, so bytes 234 to 255 are redrawn and 0 to 233 (9 × 26
    ''' values) remain. For max = 3, only 255 is rejected. max must be between 1 and 256, since 0
    ''' would divide by zero.
    ''' </summary>
    Private Shared Function RandomInt(ByVal max As Integer) As Integer
        Dim buffer(0) As Byte
        Do
            Rng.GetBytes(buffer)
        Loop While buffer(0) >= 256 - (256 Mod max)
        Return buffer(0) Mod max
    End Function
End Class
