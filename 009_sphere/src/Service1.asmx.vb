Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.IO
Imports System.Configuration

''' <summary>
''' Every web method below works on the same account file, "Accounts\sphereacct.scp", under the
''' folder named by the "dir" app setting. Each call opens the file in append mode, writes, and
''' closes it, so changes are added to the end of the file and earlier text is never rewritten.
''' </summary>
<System.Web.Services.WebService(Namespace:="http://tempuri.org/sphere/Service1")> _
Public Class Service1
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Created in InitializeComponent and released in Dispose.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

#Region " Web Services Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'Cet appel est requis par le concepteur de services Web.
        InitializeComponent()

        'Ajoutez votre propre code d'initialisation après l'appel à InitializeComponent()

    End Sub

    'REMARQUE : la procédure suivante est requise par le concepteur de services web.
    'Elle est requise pour le Concepteur de services Web.
    'Vous pouvez la modifier à l'aide du concepteur de services Web.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    ''' <summary>
    ''' The container is released only when disposing is True, and the base class is always disposed
    ''' afterwards.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        'CODEGEN : REMARQUE : la procédure suivante est requise par le concepteur de service XML
        'Ne la modifiez pas à l'aide de l'éditeur de code.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ' Fonctions personnelles pour sphere
    ' ----------------------------------

#Region " Functions "

    ''' <summary>
    ''' Opens the account file for append and prints an empty string, so nothing is added to its
    ''' content. The file is created if it is missing. Any exception, such as a missing folder or a
    ''' permission error, gives False.
    ''' </summary>
    <WebMethod()> Public Function TestAccess() As Boolean
        Try
            Dim path As String = ConfigurationManager.AppSettings("dir")
            Dim filenum As Integer = FreeFile()

            FileOpen(filenum, path & "\Accounts\sphereacct.scp", OpenMode.Append)
            Print(filenum, "")
            FileClose(filenum)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

#End Region

    ''' <summary>
    ''' Same check as TestAccess, but it appends a "// Test" line, so each call makes the file one
    ''' line longer. It has no WebMethod attribute, so it is not exposed by the service.
    ''' </summary>
    Function CanWrite() As Boolean
        Try
            Dim path As String = ConfigurationManager.AppSettings("dir")
            Dim filenum As Integer = FreeFile()

            FileOpen(filenum, path & "\Accounts\sphereacct.scp", OpenMode.Append)
            PrintLine(filenum, "// Test")
            FileClose(filenum)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Only checks that the file exists. It does not open the file, so it says nothing about write
    ''' access.
    ''' </summary>
    <WebMethod()> Public Function AccountFileExist() As Boolean
        Dim path As String = ConfigurationManager.AppSettings("dir")
        If File.Exists(path & "\Accounts\sphereacct.scp") Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Adds a new section instead of changing an existing one. For example, login "bob" with hash
    ''' "ABC" appends "[bob]" and then "PASSWORD=abc".
    ''' </summary>
    <WebMethod()> Public Function SetPassword(ByVal login As String, ByVal md5pass As String) As Boolean
        Dim filenum As Integer = 0
        Try
            ' A CR or LF in a value could start a new key or section in the file, so such input is
            ' refused before the file is opened.
            If Not IsSingleLine(login) OrElse Not IsSingleLine(md5pass) Then Return False
            Dim path As String = ConfigurationManager.AppSettings("dir")
            filenum = FreeFile()
            FileOpen(filenum, path & "\Accounts\sphereacct.scp", OpenMode.Append)
            PrintLine(filenum, "[" & login & "]")
            PrintLine(filenum, "PASSWORD=" & md5pass.ToLower())
            FileClose(filenum)
        Catch ex As Exception
            ' filenum stays 0 until FreeFile returns a file number, so the file is closed only if
            ' it was actually opened.
            If filenum <> 0 Then FileClose(filenum)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Reports failure by throwing, unlike SetPassword, which returns False.
    ''' </summary>
    <WebMethod()> Public Sub CreateAccount(ByVal login As String, ByVal md5pass As String, ByVal plevel As Integer)
        If Not IsSingleLine(login) OrElse Not IsSingleLine(md5pass) Then
            Throw New ArgumentException("Nom de compte ou mot de passe invalide.")
        End If
        Dim filenum As Integer = 0
        Try
            Dim path As String = ConfigurationManager.AppSettings("dir")
            filenum = FreeFile()
            FileOpen(filenum, path & "\Accounts\sphereacct.scp", OpenMode.Append)
            PrintLine(filenum, "[" & login & "]")
            PrintLine(filenum, "PASSWORD=" & md5pass.ToLower())
            ' The PLEVEL line is written only when plevel is above 1. A value of 2 writes
            ' "PLEVEL=2", while 1, 0 or a negative value writes no PLEVEL line.
            If plevel > 1 Then PrintLine(filenum, "PLEVEL=" & plevel)
        Catch ex As System.IO.IOException
            Throw New Exception("Erreur d'écriture sur les comptes.")
        Catch ex As UnauthorizedAccessException
            Throw New Exception("Problème d'autorisation sur le disque.")
        Finally
            ' Closes the file whether or not the writes succeeded.
            If filenum <> 0 Then FileClose(filenum)
        End Try

    End Sub


    ''' <summary>
    ''' Always writes all three keys. BLOCK and JAIL are written as 1 or 0, and PLEVEL is written
    ''' even when it is 0 or negative.
    ''' </summary>
    <WebMethod()> Public Function SetAccountState(ByVal login As String, ByVal isblocked As Boolean, ByVal isjailed As Boolean, _
        ByVal plevel As Integer) As Boolean
        Dim filenum As Integer = 0
        Try
            If Not IsSingleLine(login) Then Return False
            Dim path As String = ConfigurationManager.AppSettings("dir")
            filenum = FreeFile()
            FileOpen(filenum, path & "\Accounts\sphereacct.scp", OpenMode.Append)
            PrintLine(filenum, "[" & login & "]")

            If isblocked Then
                PrintLine(filenum, "BLOCK=1")
            Else
                PrintLine(filenum, "BLOCK=0")
            End If

            If isjailed Then
                PrintLine(filenum, "JAIL=1")
            Else
                PrintLine(filenum, "JAIL=0")
            End If

            PrintLine(filenum, "PLEVEL=" & plevel)

            FileClose(filenum)
        Catch ex As Exception
            If filenum <> 0 Then FileClose(filenum)
            Return False

        End Try
        Return True
    End Function

    ' Une valeur écrite dans le fichier de comptes doit tenir sur une seule ligne
    Private Function IsSingleLine(ByVal value As String) As Boolean
        ' Nothing is rejected, but an empty string passes.
        Return value IsNot Nothing AndAlso value.IndexOfAny(New Char() {ControlChars.Cr, ControlChars.Lf}) < 0
    End Function

    ' Proc d'erreur
    Private Sub ThrowException(ByVal ex As Exception)
        ' Appends the exception's message, source, stack trace and target method name to
        ' error.txt, which is located through Server.MapPath(""). It writes the details and does
        ' not rethrow.
        Dim filename As Integer = FreeFile()
        FileOpen(filename, Server.MapPath("") & "\error.txt", OpenMode.Append)
        PrintLine(filename, "")
        PrintLine(filename, "Message -> " & ex.Message)
        PrintLine(filename, "Source -> " & ex.Source)
        PrintLine(filename, "StackTrace -> " & ex.StackTrace)
        PrintLine(filename, "TargetSite -> " & ex.TargetSite.Name)
        PrintLine(filename, "")
        PrintLine(filename, "------------------------------------------")
        FileClose(filename)
    End Sub

End Class
