Imports System.Security.Principal
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace SiteWeb
''' <summary>
''' The screenshot management panel (GestionScreen.ascx) shown to the admin; it names the user whose
''' profile the page gave it.
''' </summary>
Public Class CGestionScreen
    Inherits UserControl

    Public UserProfile As IPrincipal
    Protected WithEvents UserName As Label

    Private Sub CGestionScreen_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If UserProfile IsNot Nothing Then UserName.Text = UserProfile.Identity.Name
    End Sub
End Class
End Namespace
