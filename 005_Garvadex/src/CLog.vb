' Represents one row of tblLoginLog and reads and writes that table. GetLogs turns rows into CLog
' objects, either every row or only those from the last seven days. Send inserts one row. It opens
' the CBaseClass connection only when that connection is not already open and closes only what it
' opened. Actions are stored as the integer of the LogAction enum, and ActionName turns that
' integer back into a French label, some wrapped in HTML font colours.
Imports System.Data.SqlClient
Imports System.Data

Public Class CLog
    Private xID As Integer
    Public Property ID() As Integer
        Get
            Return xID
        End Get
        Set(ByVal value As Integer)
            xID = value
        End Set
    End Property
    Private xCompte As String
    Public Property Compte() As String
        Get
            Return xCompte
        End Get
        Set(ByVal value As String)
            xCompte = value
        End Set
    End Property
    Private xIP As String
    Public Property IP() As String
        Get
            Return xIP
        End Get
        Set(ByVal value As String)
            xIP = value
        End Set
    End Property
    ''' <summary>
    ''' The INSERT in Send lists no Temps column, so the stored time is whatever the table gives a
    ''' new row.
    ''' </summary>
    Private xTemps As Date
    Public Property Temps() As Date
        Get
            Return xTemps
        End Get
        Set(ByVal value As Date)
            xTemps = value
        End Set
    End Property
    Private xAction As LogAction
    Public Property Action() As LogAction
        Get
            Return xAction
        End Get
        Set(ByVal value As LogAction)
            xAction = value
        End Set
    End Property
    Private xDescription As String
    Public Property Description() As String
        Get
            Return xDescription
        End Get
        Set(ByVal value As String)
            xDescription = value
        End Set
    End Property
    Private xIsPlayer As Boolean
    Public Property IsPlayer() As Boolean
        Get
            Return xIsPlayer
        End Get
        Set(ByVal value As Boolean)
            xIsPlayer = value
        End Set
    End Property

    Public Shared Sub CheckForArchive()
    End Sub


    ''' <summary>
    ''' orderby is appended as a bare integer, so SQL Server reads it as a position in the select
    ''' list: 1 sorts by ID, 4 by Temps, and so on, ascending. A value outside 1..7 makes the query
    ''' fail.
    ''' </summary>
    Public Shared Function GetLogs(ByVal includearchive As Boolean, ByVal orderby As Integer) As CLog()
        Dim recordset As SqlDataReader
        ' Starts as an empty array, so a query with no rows returns a zero-length array rather
        ' than Nothing.
        Dim lRet(-1) As CLog
        Dim l As CLog
        Dim bdd As New CBaseClass
        Dim cmd As New SqlCommand
        cmd.Connection = bdd.CnGarvadex
        If includearchive Then
            cmd.CommandText = "SELECT ID, Compte, IP, Temps, Action, Description, IsPlayer FROM [tblLoginLog] ORDER BY " & orderby
        Else
            cmd.CommandText = "SELECT ID, Compte, IP, Temps, Action, Description, IsPlayer FROM [tblLoginLog] WHERE Temps >= @Temps ORDER BY " & orderby
            ' The cutoff is exactly seven days before the server's current time, time of day
            ' included, not the start of that day.
            cmd.Parameters.AddWithValue("@Temps", Date.Now.AddDays(-7))
        End If

        Try
        ' Open sits inside the Try, so the Finally Close runs whether Open, the read or a cast
        ' throws.
        bdd.CnGarvadex.Open()
        recordset = cmd.ExecuteReader
        While recordset.Read
            l = New CLog
            ' Every column except Description must be non-null; a DBNull in any of them throws
            ' InvalidCastException and ends the read.
            l.ID = CType(recordset(0), Integer)
            l.Compte = CType(recordset(1), String)
            l.IP = CType(recordset(2), String)
            l.Temps = CType(recordset(3), Date)
            ' The stored integer is cast without a check; a number with no enum member is kept as
            ' is, and ActionName then gives an empty string.
            l.Action = CType(recordset(4), LogAction)
            ' Concatenating with an empty string turns a DBNull description into "" instead of
            ' failing the cast.
            l.Description = CType(recordset(5) & "", String)
            l.IsPlayer = CType(recordset(6), Boolean)

            ' Each row grows the array by one element and copies the existing ones, then stores
            ' the new object in the last slot.
            ReDim Preserve lRet(UBound(lRet) + 1)
            lRet(UBound(lRet)) = l
        End While

        Finally
        bdd.CnGarvadex.Close()
        End Try

        Return lRet
    End Function

    ''' <summary>
    ''' Values are numbered consecutively from 0 and stored in the database as integers. Inserting
    ''' or reordering a member shifts every later value and changes the meaning of rows already
    ''' logged, so new actions belong at the end.
    ''' </summary>
    Enum LogAction
        None = 0
        Login
        AcceptInsc
        RefuseInsc
        DeleteInsc
        SendMessageMainPage
        ChangeInfo
        AuthFail
        DeleteGM
        ModifGM
        ReadTODO
        ReadManuel
        ChangePassword
        DeleteAvert
        AddGM
        ReactiveGM
        SupprimeFormulaire
    End Enum

    ''' <summary>
    ''' Some labels are plain text and others carry HTML font markup, so the result is meant to be
    ''' written into a page without encoding.
    ''' </summary>
    Public ReadOnly Property ActionName() As String
        Get
            Select Case Me.Action
                Case LogAction.None
                    Return "Aucune"
                Case LogAction.Login
                    Return "<font color=green>Authentification</font>"
                Case LogAction.AcceptInsc
                    Return "Inscription Accepté"
                Case LogAction.RefuseInsc
                    Return "Inscription Refusé"
                Case LogAction.DeleteInsc
                    Return "Inscription Supprimé"
                Case LogAction.SendMessageMainPage
                    Return "<font color=orange>Changement de la page d'accueil</font>"
                Case LogAction.ChangeInfo
                    Return "<font color=green>Changement information personnel</font>"
                Case LogAction.AuthFail
                    Return "<font color=red>Erreur d'authentification</font>"
                Case LogAction.DeleteGM
                    Return "<font color=red>Suppression d'un GM</font>"
                Case LogAction.ModifGM
                    Return "<font color=orange>Modification d'information d'un GM</font>"
                Case LogAction.ReadTODO
                    Return "<font color=green>Consultation de la liste TODO</font>"
                Case LogAction.ReadManuel
                    Return "<font color=green>Consultation du Manuel GM</font>"
                Case LogAction.ChangePassword
                    Return "<font color=red>Changement du mot de passe</font>"
                Case LogAction.DeleteAvert
                    Return "<font color=red>Supression d'un avertissement</font>"
                Case LogAction.AddGM
                    Return "<font color=orange>Ajout d'un GM</font>"
                Case LogAction.ReactiveGM
                    Return "<font color=orange>Réactivation d'un GM</font>"
                Case LogAction.SupprimeFormulaire
                    Return "<font color=red>Supression d'un formulaire GM</font>"
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    Public Shared Sub Send(ByVal Compte As String, ByVal IPAdress As String, ByVal Cn As CBaseClass, ByVal Reason As LogAction, ByVal Description As String, Optional ByVal IsPlayer As Boolean = False)
        ' A missing connection holder is replaced by a new CBaseClass, so the insert still runs.
        If Cn Is Nothing Then
            Cn = New CBaseClass

        End If

        Dim ConnectionisAlreadyOpened As Boolean
        ' Remembering the starting state lets a caller that already opened the connection keep it
        ' open for further work after logging.
        If Cn.CnGarvadex.State = ConnectionState.Open Then
            ConnectionisAlreadyOpened = True

        Else
            ConnectionisAlreadyOpened = False
            ' Open is outside the Try, so if it fails the Finally never runs; there is nothing to
            ' close at that point.
            Cn.CnGarvadex.Open()

        End If

        Try
        Dim cmd As New SqlCommand("INSERT into tblLoginLog (Compte, IP, Action, Description, isPlayer) VALUES (@Compte, @IP, @Action, @Description, @isPlayer)", Cn.CnGarvadex)
        cmd.Parameters.AddWithValue("@Compte", Compte)
        cmd.Parameters.AddWithValue("@IP", IPAdress)
        ' The enum goes in as its underlying integer, matching how GetLogs casts the column back.
        cmd.Parameters.AddWithValue("@Action", Reason)
        cmd.Parameters.AddWithValue("@Description", Description)
        cmd.Parameters.AddWithValue("@isPlayer", IsPlayer)
        cmd.ExecuteNonQuery()

        Finally
        If Not ConnectionisAlreadyOpened Then
            Cn.CnGarvadex.Close()

        End If
        End Try

    End Sub

    ''' <summary>
    ''' This overload always uses a new CBaseClass, the same as calling the other overload with
    ''' Nothing.
    ''' </summary>
    Public Shared Sub Send(ByVal Compte As String, ByVal IPAdress As String, ByVal Reason As LogAction, ByVal Description As String, Optional ByVal IsPlayer As Boolean = False)
        Dim bdd As New CBaseClass
        Send(Compte, IPAdress, bdd, Reason, Description, IsPlayer)

    End Sub

End Class
