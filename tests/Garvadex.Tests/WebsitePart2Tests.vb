Imports System.Data.SqlClient
Imports System.Drawing
Imports MySql.Data.MySqlClient

''' <summary>
''' The website's classes, part 2, as the site calls them, against the SQL Server stand-in and MariaDB.
''' </summary>
Public Class WebsitePart2Tests
    ''' <summary>
    ''' Eight characters of a fresh GUID, new for each test instance, keep this test's rows apart
    ''' from others.
    ''' </summary>
    Private ReadOnly U As String = Guid.NewGuid.ToString("N").Substring(0, 8)

    Private Shared Function SqlScalar(ByVal text As String, ByVal ParamArray args() As Object) As Object
        Dim db As New CBaseClass
        db.CnGarvadex.Open()
        Dim cmd As New SqlCommand(text, db.CnGarvadex)
        For i As Integer = 0 To args.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, args(i))
        Next
        SqlScalar = cmd.ExecuteScalar()
        db.CnGarvadex.Close()
    End Function

    ''' <summary>
    ''' Runs the text as given on the MySQL connection, with no parameters, and returns its first
    ''' value.
    ''' </summary>
    Private Shared Function MyScalar(ByVal text As String) As Object
        Dim db As New CBaseClass
        db.CnMySQL.Open()
        MyScalar = New MySqlCommand(text, db.CnMySQL).ExecuteScalar()
        db.CnMySQL.Close()
    End Function

    <Fact>
    Public Sub BugTrackerPostConfirmNotesAndDelete()
        Dim bug As New CBug With {.Description = "Crash <b> " & U, .CompteID = 7, .KeyWords = U}
        bug.Post()
        ' GetLastID returns the bug just posted, and GetBugs lists it first.
        Dim id As Integer = CBug.GetLastID()
        Assert.Equal(id, CBug.GetBugs()(0).ID)
        bug = CBug.GetBug(id)
        ' The markup in the description is stored as it was given.
        Assert.Equal({"Crash <b> " & U, U, "Nouveau"}, {bug.Description, bug.KeyWords, bug.StatusString})
        Assert.Equal(7, bug.GetLastPost().CompteID)
        CBug.PostNote(id, 9, True, True, "Vu " & U)
        CBug.PostNote(id, 11, False, False, "Moi aussi")
        Assert.Equal(2, CBug.CountSubMessage(id))
        ' The first note, whose two flags are True, moves the new bug to Acknowledged.
        Assert.Equal(CBugBase.BugStatus.Acknowledged, CBug.GetBug(id).Status)
        ' The last post is now the second note's author, not the bug's.
        Assert.Equal(11, bug.GetLastPost().CompteID)
        Dim note As CBugNote = bug.GetBugNotes().Single(Function(n) n.CompteIDGM)
        Assert.Equal("Vu " & U, note.Description)
        ' Only a new bug is confirmed.
        CBug.SetStatus(id, CBugBase.BugStatus.Resolved)
        CBug.ConfirmBug(id)
        CBug.SetFileName(id, U & ".png")
        bug = CBug.GetBug(id)
        Assert.Equal({"Corrigé", U & ".png"}, {bug.StatusString, bug.FileName})
        CBugBase.DeleteMsg(note.ID)
        ' Deleting one note leaves one message; deleting the bug then leaves none.
        Assert.Equal(1, CBug.CountSubMessage(id))
        CBug.DeleteBug(id)
        Assert.Null(CBug.GetBug(id))
        Assert.Equal(0, CBug.CountSubMessage(id))
    End Sub

    ' Other accepted images are hidden for the test and accepted again after it.
    <Fact>
    Public Sub ScreenshotPagesAcceptRandomAndNewest()
        ' The ids of the currently accepted images are kept so the Finally block can accept them
        ' again.
        Dim shown As ArrayList = CScreen.GetIDs(False)
        SqlScalar("UPDATE Images SET accept = 0")
        Try
            ' Seventeen new images, none accepted yet.
            Dim ids As List(Of Integer) = Enumerable.Range(1, 17).Select(Function(i) CScreen.Insert("Vue " & i & " " & U, "Miratix")).ToList()
            ' With nothing accepted, the random draw gives an empty array and the single draw
            ' gives Nothing.
            Assert.Empty(CScreen.GetRandImages(3))
            Assert.Null(CScreen.GetRandImage())
            Dim unseen As Integer = CScreen.GetNotAcceptedImagesCount()
            CScreen.AcceptImage(ids(0))
            CScreen.AcceptImage(ids(1))
            Assert.Equal(unseen - 2, CScreen.GetNotAcceptedImagesCount())
            ' Asking for three random images when only two are accepted returns just those two.
            Assert.Equal(ids.Take(2), CScreen.GetRandImages(3).Select(Function(s) s.ID).OrderBy(Function(i) i))
            Assert.Equal(ids(1), CScreen.GetLastScreen().ID)
            For Each id As Integer In ids.Skip(2)
                CScreen.AcceptImage(id)
            Next
            Dim waiting As Integer = CScreen.Insert("Attente " & U, "Kaz")
            ' With the 17 accepted images, 16 per page give 2 pages: the newest 16 on page 1 and
            ' the oldest alone on page 2.
            Assert.Equal(2, CScreen.GetPageCount())
            Assert.Equal(Enumerable.Reverse(ids).Take(16), CScreen.GetImages(False, 1).Select(Function(s) s.ID))
            Assert.Equal({ids(0)}, CScreen.GetImages(False, 2).Select(Function(s) s.ID))
            ' With True the listing shows images not yet accepted, so the waiting one is first.
            Assert.Equal(waiting, CScreen.GetImages(True, 1)(0).ID)
            Assert.Equal(waiting, CScreen.GetNewImages().Last().ID)
            Assert.Equal(3, CScreen.GetRandImages(3).Select(Function(s) s.ID).Distinct().Count())
            For Each id As Integer In ids.Append(waiting)
                ' Empty paths are passed because these rows have no image files.
                CScreen.DeleteImage(id, "", "")
            Next
        Finally
            ' Only the images accepted at the start are accepted again; others stay as they were.
            For Each id As Integer In shown
                CScreen.AcceptImage(id)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub ScreenshotCommentsAndDeleteWithFiles()
        Dim id As Integer = CScreen.Insert("Port " & U, " Miratix ")
        CScreen.InsertPost(id, "Kaz", "Beau " & U)
        CScreen.InsertPost(id, "Rex", "Bof")
        Dim shot As CScreen = CScreen.GetImage(id)
        ' The poster name is trimmed, and the total counts both comments.
        Assert.Equal({"Miratix", "2"}, {shot.Poster, shot.Total_Post.ToString})
        Dim posts As CImagePost() = shot.GetPostFromScreen()
        Assert.Equal({"Beau " & U, "Bof"}, posts.Select(Function(p) p.post_text))
        CImagePost.DeletePost(posts(0).imagepost_id)
        Assert.Equal("Rex", shot.GetPostFromScreen().Single().nickname)
        Dim small As String = Path.GetTempFileName(), big As String = Path.GetTempFileName()
        ' Deleting removes both files given, the row and its comments.
        CScreen.DeleteImage(id, small, big)
        Assert.False(File.Exists(small) OrElse File.Exists(big))
        Assert.Null(CScreen.GetImage(id))
        Assert.Equal(0, CInt(SqlScalar("SELECT COUNT(*) FROM ImagePost WHERE image_id = @p0", id)))
    End Sub

    <Fact>
    Public Sub WebLinksAddUpdateListDelete()
        CWebLink.AddLink("Site " & U, "http://site.example/" & U)
        Dim link As CWebLink = CWebLink.GetLinks().Single(Function(l) l.Name = "Site " & U)
        Assert.Equal("http://site.example/" & U, link.Link)
        link.Name = "Wiki " & U
        CWebLink.UpdateLink(link)
        ' UpdateLink writes the changed name back to the same row.
        Assert.Equal("Wiki " & U, CWebLink.GetLink(link.ID).Name)
        CWebLink.DeleteLink(link.ID)
        Assert.Null(CWebLink.GetLink(link.ID))
    End Sub

    <Fact>
    Public Sub RaceLoreWordsAndRelationUpsert()
        Dim race As String = "r" & U
        ' A race with no words gives Nothing, not an empty array.
        Assert.Null(CRaceLang.GetLangs(race))
        CRaceLang.InsertLang(race, "kal", "feu")
        CRaceLang.InsertLang(race, "vas", "grand")
        Dim words As CRaceLang() = CRaceLang.GetLangs(race)
        Assert.Equal({"kal", "vas"}, words.Select(Function(w) w.cmot))
        CRaceLang.DeleteLang(words(0).cdefid)
        Assert.Equal("grand", CRaceLang.GetLangs(race).Single().cdef)
        CRaceRelation.SetRelation(race, "elfe", 2, "allies")
        ' SetRelation keys on the ordered pair of races, so this call replaces the first one's
        ' value and text.
        CRaceRelation.SetRelation(race, "elfe", -3, "ennemis")
        ' The reverse pair is a separate row and is not among the relations of race.
        CRaceRelation.SetRelation("elfe", race, 1, "")
        Dim rel As CRaceRelation = CRaceRelation.GetRelations(race).Single()
        Assert.Equal({"elfe", "-3", "ennemis"}, {rel.craceid2, rel.nvalue, rel.trelation})
    End Sub

    <Fact>
    Public Sub LoginLogArchiveAndOrder()
        CLog.Send("b" & U, "127.0.0.1", CLog.LogAction.Login, "ok")
        CLog.Send("a" & U, "127.0.0.2", Nothing, CLog.LogAction.AuthFail, "mauvais", True)
        ' Written directly with a time eight days back, so only the archived listing includes it.
        SqlScalar("INSERT INTO tblLoginLog (Compte, IP, Temps, Action, IsPlayer) VALUES (@p0, '::1', @p1, 1, 0)", "c" & U, Date.Now.AddDays(-8))
        Dim recent As CLog() = CLog.GetLogs(False, 2).Where(Function(l) l.Compte.EndsWith(U)).ToArray()
        Assert.Equal({"a" & U, "b" & U}, recent.Select(Function(l) l.Compte))
        ' The second Send, with its last argument True, marks the entry as a player's.
        Assert.True(recent(0).IsPlayer)
        Assert.Equal(CLog.LogAction.AuthFail, recent(0).Action)
        Dim all As CLog() = CLog.GetLogs(True, 2).Where(Function(l) l.Compte.EndsWith(U)).ToArray()
        Assert.Equal({"a" & U, "b" & U, "c" & U}, all.Select(Function(l) l.Compte))
        ' The row written without a description reads back as "".
        Assert.Equal("", all(2).Description)
    End Sub

    <Fact>
    Public Sub HomeMessagesSaveLatestOneList()
        Dim msg As New SiteWeb.CMainMessage With {.csubject = "Bienvenue " & U, .ctext = " Texte ", .cnickname_posted = "Miratix"}
        msg.Save("gm")
        Dim latest As SiteWeb.CMainMessage = SiteWeb.CMainMessage.GetLastest()
        ' Saving trims the text.
        Assert.Equal({"Bienvenue " & U, "Texte"}, {latest.csubject, latest.ctext})
        ' The saved message knows its row, so saving it again updates that row.
        Assert.Equal(latest.cmsgid, msg.cmsgid)
        ' A message that was never updated reads its update date as Date.MinValue.
        Assert.Equal(Date.MinValue, latest.ddateupdated)
        Call New SiteWeb.CMainMessage With {.csubject = "Off " & U, .bdisabled = True}.Save("gm")
        ' A disabled message does not become the latest.
        Assert.Equal(latest.cmsgid, SiteWeb.CMainMessage.GetLastest().cmsgid)
        latest.ctext = "Nouveau"
        latest.ddateupdated = Date.Now
        ' Changing a field after loading marks the message as not saved.
        Assert.False(latest.IsSaved)
        latest.Save("gm")
        Dim one As SiteWeb.CMainMessage = SiteWeb.CMainMessage.GetMessage(latest.cmsgid)
        Assert.Equal("Nouveau", one.ctext)
        Assert.NotEqual(Date.MinValue, one.ddateupdated)
        Assert.Contains(SiteWeb.CMainMessage.GetMessages(), Function(m) m.csubject = "Off " & U AndAlso m.bdisabled)
    End Sub

    ' The console's command c fills the World tables from the sample shard.
    <Fact>
    Public Sub WorldCharactersFromTheConsoleReport()
        ' Each run gets a new working folder; the console reads the sample shard into the World
        ' tables.
        Repo.RunConsole(Repo.NewFolder(), "c", "x")
        Dim c As SiteWeb.CWorldChar = SiteWeb.CWorldChar.GetCharsFromAccount("admin").Single()
        ' The character's base strength and current strength are kept apart, 60 and 65.
        Assert.Equal({"Miratix", "Humain", "60", "65"}, {c.Name, c.Race, c.OStr.ToString, c.Str.ToString})
        c = SiteWeb.CWorldChar.GetChar(c.ID)
        ' Skills are indexed by skill number.
        Assert.Equal({800, 455}, {c.Skills(7), c.Skills(34)})
        Assert.Equal("Humain", c.Tags.Cast(Of SiteWeb.CTag).Single(Function(t) t.Name = "Race").Value)
    End Sub

    <Fact>
    Public Sub GmEventPostListSaveDelete()
        SqlScalar("INSERT INTO Anims (Intro, Titre, IsFinish, GM) VALUES ('Intro', @p0, 0, 'Miratix')", "Chasse " & U)
        ' Tests run one at a time, so the highest id is the row just inserted.
        Dim id As Integer = CInt(SqlScalar("SELECT MAX(ID) FROM Anims"))
        Dim anim As New CAnim(id)
        Assert.Equal("Chasse " & U, anim.Titre)
        anim.PostAnimData("<b>Début</b>", "Miratix", False)
        anim.PostAnimData("Secret", "Kaz", True)
        anim.GetAnim()
        ' Texts are HTML-encoded when posted, including é as &#233;.
        Assert.Equal({"&lt;b&gt;D&#233;but&lt;/b&gt;", "Secret"}, anim.Anims.Cast(Of CAnimData).Select(Function(d) d.Texte))
        Dim data As CAnimData = anim.Anims(1)
        data.Texte = "Public"
        data.GMOnly = False
        ' SaveAnimData writes the changed text and flag back to the same row.
        anim.SaveAnimData(data)
        anim.DeleteAnimData(anim.Anims(0))
        anim.isFinish = True
        anim.Titre = "Fin " & U
        anim.Save()
        Dim again As New CAnim
        again.GetFrom(id)
        again.GetAnim()
        Assert.True(again.isFinish)
        Assert.Equal("Public", again.Anims.Cast(Of CAnimData).Single(Function(d) Not d.GMOnly).Texte)
        Assert.Contains(CAnim.GetAllAnims().Cast(Of CAnim), Function(a) a.ID = id AndAlso a.Titre = "Fin " & U)
        ' An event never loaded is refused.
        Assert.Equal("ID is 0", Assert.Throws(Of Exception)(Sub() Call New CAnim().Save()).Message)
    End Sub

    <Fact>
    Public Sub ForumUsersTopicsAndPost()
        Dim name As String = "joueur" & U
        Assert.False(CForumUsers.UserExist(name))
        ' AddUser returns the new user's id and also gives the user a single-user group, checked
        ' next.
        Dim id As Integer = CForumUsers.AddUser(name, "secret", "j@shard.example", "", Nothing)
        Assert.True(CForumUsers.UserExist(name))
        Dim group As Object = MyScalar("SELECT g.group_description FROM phpbb_user_group ug JOIN phpbb_groups g ON g.group_id = ug.group_id WHERE g.group_single_user = 1 AND ug.user_id = " & id)
        Assert.Equal("Personal User", group)
        CForumUsers.ChangePassword(id, "autre")
        ' The stored value is a 32-character hex digest, not the plain password.
        Assert.Equal("c855c7886798a44f067f1cb91262e2d5", MyScalar("SELECT user_password FROM phpbb_users WHERE user_id = " & id))
        CForumUsers.SetUserAdmin(id)
        Dim user As CForumUsers = CForumUsers.GetUser(id)
        Assert.Equal({name, "1"}, {user.username, user.user_level.ToString})
        ' A random forum id keeps these topics apart from ones left by earlier runs.
        Dim forum As Integer = 1000 + New Random().Next(60000)
        For i As Integer = 1 To 3
            ' Post times are 86400 seconds times i, one day per post.
            MyScalar("INSERT INTO phpbb_posts (topic_id, forum_id, poster_id, post_time, poster_ip, post_username) VALUES (0, " & forum & ", " & id & ", " & (86400 * i) & ", '7f000001', 'p" & i & "')")
            ' Each topic's last post is the post just inserted, taken as the highest post id.
            MyScalar("INSERT INTO phpbb_topics (forum_id, topic_title, topic_poster, topic_time, topic_last_post_id) SELECT " & forum & ", 'Sujet " & i & "', " & id & ", 60, MAX(post_id) FROM phpbb_posts")
        Next
        Dim topics As CForumTopics() = CForumTopics.GetTopics(forum, CForumTopics.Order.Desc, 2)
        Assert.Equal({"Sujet 3", "Sujet 2"}, topics.Select(Function(t) t.topic_title))
        Assert.Equal("Sujet 1", CForumTopics.GetTopics(forum, CForumTopics.Order.Asc)(0).topic_title)
        Dim post As CForumPosts = CForumPosts.GetPost(topics(0).topic_last_post_id)
        ' Post 3 has time 3 × 86400 = 259200 seconds after the epoch, which is 1970-01-04.
        Assert.Equal({"p3", forum.ToString, "1970-01-04"}, {post.post_username, post.forum_id.ToString, post.post_time.ToString("yyyy-MM-dd")})
        ' An edit time of 0 reads as Date.MinValue, as IntToDate(0) does below.
        Assert.Equal(Date.MinValue, post.post_edit_time)
    End Sub

    <Fact>
    Public Sub MySqlDatabasesTablesAndDates()
        Dim m As New CBaseMysql
        Assert.Contains("garvadex", m.ShowDatabases().Cast(Of String))
        Assert.Contains("phpbb_users", m.ShowTables("garvadex").Cast(Of String))
        Dim name As String = "gx_" & U
        m.CreateDatabase(name)
        ' The existence check ignores case.
        Assert.True(m.DataBaseExist(name.ToUpper))
        MyScalar("DROP DATABASE " & name)
        ' Dates are seconds since the 1970 epoch, so 86400 is one day later; 0 is read as
        ' Date.MinValue.
        Assert.Equal(New Date(1970, 1, 2), m.IntToDate(86400))
        Assert.Equal(86400, m.DateToInt(New Date(1970, 1, 2)))
        Assert.Equal(Date.MinValue, m.IntToDate(0))
        Assert.Equal("a, b", m.Implode(", ", New ArrayList From {"a", "b"}))
    End Sub

    <Fact>
    Public Sub AccessTokenRolesAndMenuIcons()
        Dim token As New CAccessToken With {.IsGm = True}
        Assert.False(token.IsPlayer)
        token.IsGm = False
        ' IsPlayer is always the opposite of IsGm.
        Assert.True(token.IsPlayer)
        Dim group As New CMenuIconGroup
        For Each level As Integer In {0, 2, 1}
            group.AddIcon(New CMenuIcon With {.nRqPlevel = level, .cTitle = "n" & level})
        Next
        ' All three icons are kept; filtering to level 1 or less leaves the level 0 and level 1
        ' icons.
        Assert.Equal({"n0", "n1"}, group.CMenuIcons.Where(Function(i) i.nRqPlevel <= 1).Select(Function(i) i.cTitle))
    End Sub

    <Fact>
    Public Sub JpegConvertAndResize()
        Dim folder As String = Repo.NewFolder()
        Dim png As String = Path.Combine(folder, "a.png"), jpg As String = Path.Combine(folder, "a.jpg")
        Using b As New Bitmap(40, 20, Imaging.PixelFormat.Format32bppArgb)
            b.Save(png, Imaging.ImageFormat.Png)
            Using small As Bitmap = New CJpeg().ResizeImage(b, 10, 30)
                ' The result is 30 wide and 10 high, so ResizeImage takes the height before the
                ' width.
                Assert.Equal({30, 10}, {small.Width, small.Height})
            End Using
        End Using
        Call New CJpeg().ConvertToJPG(png, jpg, 80)
        Using j As Image = Image.FromFile(jpg)
            Assert.Equal(Imaging.ImageFormat.Jpeg, j.RawFormat)
            ' Converting keeps the 40-pixel width and writes a real JPEG.
            Assert.Equal(40, j.Width)
        End Using
    End Sub

    <Fact>
    Public Sub CleanHtmlAndRandomList()
        ' Tags and the script body are removed, &nbsp; becomes a space and accents stay; the
        ' expected value includes the leading and two trailing spaces.
        Assert.Equal(" Salut été  ", Searchs.CleanHtml.Clean("<p>Salut&nbsp;<b>été</b></p><script>x()</script>"))
        Dim r As New CRandObject("ITEM={ i_gold 3  I_Silver 1 }")
        ' Names are lowercased, and the total chance is the sum 3 + 1 = 4.
        Assert.Equal({"i_gold", "i_silver"}, r.Rands.Select(Function(x) x.Name))
        Assert.Equal(4, r.GetTotalChance())
    End Sub
End Class
