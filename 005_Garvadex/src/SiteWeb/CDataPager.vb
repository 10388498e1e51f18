Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace SiteWeb
''' <summary>
''' The pager (ctlDataPager.ascx): links to PagesDisplayed pages from CurrentPage (pages from 0,
''' numbered from 1), each a client callback to the page whose answer replaces the page's form.
''' </summary>
Public Class CDataPager
    Inherits UserControl

    Public PageCount As Integer
    Public PagesDisplayed As Integer
    Public CurrentPage As Integer

    Private Sub CDataPager_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Page.ClientScript.RegisterClientScriptBlock(GetType(CDataPager), "show", "function CDataPager_Show(html) { document.forms[0].outerHTML = html; }", True)
        For i As Integer = CurrentPage To Math.Min(PageCount, CurrentPage + PagesDisplayed) - 1
            Dim Link As New HyperLink()
            Link.Text = (i + 1).ToString
            Link.NavigateUrl = "javascript:" & Page.ClientScript.GetCallbackEventReference(Page, i.ToString, "CDataPager_Show", "null")
            Controls.Add(Link)
            Controls.Add(New LiteralControl(" "))
        Next
    End Sub
End Class
End Namespace
