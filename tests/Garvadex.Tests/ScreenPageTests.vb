Imports System.Collections.Specialized
Imports System.Net
Imports Garvadex

''' <summary>
''' The screenshot gallery page (005_Garvadex/site/CIMGScreen.aspx) as the web host serves it
''' (tests/services); SCREEN_PAGE_URL is its address. Screenshots are made with CScreen.
''' </summary>
Public Class ScreenPageTests
    Private ReadOnly Url As String = If(Environment.GetEnvironmentVariable("SCREEN_PAGE_URL"), "http://127.0.0.1:8090/garvadex/CIMGScreen.aspx")
    Private ReadOnly Tag As String = Guid.NewGuid.ToString("N")

    ' 17 accepted screenshots (two pages at least) and one waiting; the accepted ids, newest first
    Private Function MakeScreens() As Integer()
        For i As Integer = 1 To 17
            CScreen.AcceptImage(CScreen.Insert(Tag & " " & i, "ana"))
        Next
        CScreen.Insert(Tag & " waiting", "bert")
        Return CScreen.GetIDs(False).Cast(Of Integer).ToArray()
    End Function

    Private Shared Function Link(ByVal id As Integer) As String
        Return "href=""CScreenDetail.aspx?ImgID=" & id & """"
    End Function

    <Fact> Public Sub FirstLoadShowsTheNewestPageTheWaitingCountAndThePager()
        Dim ids As Integer() = MakeScreens()
        Dim html As String = New WebClient().DownloadString(Url)
        Assert.All(ids.Take(16), Sub(id) Assert.Contains(Link(id), html))
        Assert.DoesNotContain(Link(ids(16)), html)
        Assert.Contains("title=""Screen : Dernier screen : " & Tag & " 17"" " & Link(ids(0)), html)
        Assert.Contains(CScreen.GetNotAcceptedImagesCount() & " screens en attente d'acceptation", html)
        Assert.Contains("href=""CIMGScreen.aspx?admin=1""", html)
        Assert.Contains("WebForm_DoCallback(&#39;__Page&#39;,1,CDataPager_Show", html)
        Assert.DoesNotContain("Gestion des screens", html)
    End Sub

    <Fact> Public Sub CallbackShowsTheAskedPage()
        Dim ids As Integer() = MakeScreens()
        ' what the pager's link posts: the form's fields, the callback's target and argument
        Dim form As New NameValueCollection From {{"__EVENTTARGET", ""}, {"__CALLBACKID", "__Page"}, {"__CALLBACKPARAM", "1"}}
        Dim answer As String = Text.Encoding.UTF8.GetString(New WebClient().UploadValues(Url, form))
        Assert.DoesNotContain("<html", answer)
        Assert.All(ids.Skip(16).Take(16), Sub(id) Assert.Contains(Link(id), answer))
        Assert.DoesNotContain(Link(ids(15)), answer)
    End Sub

    <Fact> Public Sub AdminViewShowsGestionScreen()
        MakeScreens()
        Dim html As String = New WebClient().DownloadString(Url & "?admin=1")
        Assert.Contains("Gestion des screens", html)
        Assert.DoesNotContain("CScreenDetail.aspx", html)
    End Sub
End Class
