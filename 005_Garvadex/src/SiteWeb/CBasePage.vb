Imports System.IO
Imports System.Security.Principal
Imports System.Web.UI

Namespace SiteWeb
''' <summary>
''' Base of the site's pages: Load runs the page's LoadPage. The pager's links are client callbacks
''' (a POST with __CALLBACKID and __CALLBACKPARAM) whose argument is the page of screenshots to show,
''' from 0; the callback is answered with the page's form as LoadPage left it.
''' </summary>
Public Class CBasePage
    Inherits Page
    Implements ICallbackEventHandler

    Private Sub CBasePage_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        LoadPage()
    End Sub

    Protected Overridable Sub LoadPage()
    End Sub

    ''' <summary>
    ''' The page of screenshots shown, from 0: the callback's argument, 0 outside a callback.
    ''' </summary>
    Protected ReadOnly Property CurrentPage() As Integer
        Get
            Return CInt(Val(Request.Form("__CALLBACKPARAM")))
        End Get
    End Property

    ''' <summary>
    ''' The accepted screenshots of the current page.
    ''' </summary>
    Protected Function GetScreen() As CScreen()
        Return CScreen.GetImages(False, CurrentPage + 1)
    End Function

    ''' <summary>
    ''' Loads the pager control (sControl, a CDataPager) and puts it after the form, so that a
    ''' callback's answer leaves it in place. iPageSize (screenshots a page holds) is not shown: the
    ''' pager numbers pages.
    ''' </summary>
    Protected Sub RefreshWebPagerControl(ByVal sControl As String, ByVal iPageSize As Integer, ByVal iPageCount As Integer, ByVal iPagesDisplayed As Integer, ByVal iCurrentPage As Integer)
        Dim Pager As CDataPager = LoadControl(sControl)
        Pager.PageCount = iPageCount
        Pager.PagesDisplayed = iPagesDisplayed
        Pager.CurrentPage = iCurrentPage
        Form.Parent.Controls.AddAt(Form.Parent.Controls.IndexOf(Form) + 1, Pager)
    End Sub

    ''' <summary>
    ''' Gives the user control the profile of the page's user.
    ''' </summary>
    Protected Sub CopyUserProfileFromUserToUC(ByVal uc As CGestionScreen, ByVal user As IPrincipal)
        uc.UserProfile = user
    End Sub

    Public Sub RaiseCallbackEvent(ByVal eventArgument As String) Implements ICallbackEventHandler.RaiseCallbackEvent
    End Sub

    Public Function GetCallbackResult() As String Implements ICallbackEventHandler.GetCallbackResult
        Dim Html As New StringWriter()
        Form.RenderControl(New HtmlTextWriter(Html))
        Return Html.ToString()
    End Function
End Class
End Namespace
