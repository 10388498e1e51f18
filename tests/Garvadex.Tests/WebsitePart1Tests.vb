Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' The website's classes of library 005 (registration, questionnaire, GM team, staff applications,
''' player files, in-game accounts) against the SQL Server stand-in, the account service (009) and
''' the mail sink that tests/services starts. Each test makes its own rows (logins end with Id).
''' </summary>
Public Class WebsitePart1Tests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own ten-character suffix
    ''' from a fresh GUID; it is appended to logins, emails and names so rows and mails from
    ''' different tests or runs never match each other's lookups.
    ''' </summary>
    Private ReadOnly Id As String = Guid.NewGuid.ToString("N").Substring(0, 10)

    ''' <summary>
    ''' One message parsed from the mail log: the To header as written, the subject after decoding
    ''' and the body after any base64 decoding.
    ''' </summary>
    Private Class Mail
        Public [To], Subject, Body As String
    End Class

#Region "helpers"
    ''' <summary>
    ''' Fills every field a registration needs and saves it at once, which also mails the
    ''' confirmation that the registration test checks. Login and email are tag plus Id, so each tag
    ''' gives a distinct player within a test. The password "pw" &amp; Id is what the account
    ''' assertions hash, and the CRLF in the background is what GetInscriptionText must turn into
    ''' &lt;br /&gt;.
    ''' </summary>
    Private Function NewInsc(ByVal tag As String) As CInscription
        Dim i As New CInscription
        i.Prenom = "Ana" : i.Nom = "Lune" : i.Age = 20 : i.Email = tag & Id & "@player.example"
        i.Communication = "forum" : i.Pays = "Canada" : i.Ville = "Québec" : i.Sexe = "Féminin"
        i.Compte = tag & Id : i.Password = "pw" & Id : i.Perso = "Lyra" : i.Race = CInscription.RaceID.Elevorne
        i.BG = "Née au nord." & vbCrLf & "Voyageuse."
        i.Save("")
        Return i
    End Function

    ''' <summary>
    ''' Both titles carry Id so GetGroupName and FullName can be asserted exactly; access is the
    ''' level that later shows up as PLEVEL in the members' account sections.
    ''' </summary>
    Private Function NewGroup(ByVal access As Integer) As CGMGroup
        Dim g As New CGMGroup
        g.TeamType_NomM = "Gardien" & Id : g.TeamType_NomF = "Gardienne" & Id : g.InGameAccess = access
        g.Save("")
        Return g
    End Function

    ''' <summary>
    ''' The GM is built on a fresh registration with tag, a password of "gmpw" &amp; Id, a nickname
    ''' and the group's key; the team test shows its login becomes the nickname followed by "GM".
    ''' </summary>
    Private Function NewGM(ByVal tag As String, ByVal group As CGMGroup) As CGM
        Dim gm As New CGM(NewInsc(tag), "gmpw" & Id, "Nick" & tag & Id, group.PK_TeamType)
        gm.Save("")
        Return gm
    End Function

    Private Shared Function Scalar(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        Dim cn As SqlConnection = New CBaseClass().CnGarvadex
        Using c As New SqlCommand(sql, cn)
            For i As Integer = 0 To values.Length - 1
                c.Parameters.AddWithValue("@p" & i, values(i))
            Next
            cn.Open()
            Try
                Return c.ExecuteScalar()
            Finally
                ' Closing in Finally keeps the connection from staying open when ExecuteScalar
                ' throws.
                cn.Close()
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Lowercase hex MD5 of the UTF-8 bytes, always 32 characters; the tests compare it with the
    ''' PASSWORD= values the account service writes.
    ''' </summary>
    Private Shared Function Hash(ByVal s As String) As String
        Return String.Concat(MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(s)).Select(Function(b) b.ToString("x2")))
    End Function

    ' The sections the account service appended for login, e.g. "PASSWORD=..|BLOCK=1,JAIL=0,PLEVEL=1".
    Private Shared Function Account(ByVal login As String) As String
        ' With no account file yet the result is "", which the tests read as no account.
        Dim f As String = Path.Combine(Environment.GetEnvironmentVariable("SPHERE_DIR"), "Accounts", "sphereacct.scp")
        If Not File.Exists(f) Then Return ""
        ' The login is escaped and matched only as a whole "[login]" line, case-sensitively; the
        ' capture takes the following run of UPPERCASE=value lines. Lines of one section are
        ' joined with commas and the sections, in file order, with "|", so two appended sections
        ' give "PASSWORD=h|BLOCK=1,JAIL=0,PLEVEL=1".
        Return String.Join("|", Regex.Matches(File.ReadAllText(f), "^\[" & Regex.Escape(login) & "\]\r?\n((?:[A-Z]+=.*\r?\n)*)", RegexOptions.Multiline).
            Cast(Of Match).Select(Function(m) m.Groups(1).Value.Replace(vbCr, "").Trim().Replace(vbLf, ",")))
    End Function

    ' The mails the sink printed (python's DebuggingServer: one b'...' line per line of the message).
    Private Shared Function Mails(ByVal toAddress As String) As List(Of Mail)
        ' The whole log is read on every call, so mails from earlier tests are returned too;
        ' callers pick theirs by address and subject.
        Dim log As String = File.ReadAllText(Path.Combine(Environment.GetEnvironmentVariable("GARVADEX_RUN"), "mail.log"))
        Dim result As New List(Of Mail)
        ' Skip(1) drops the text before the first separator, which belongs to no message.
        For Each part As String In log.Split({"---------- MESSAGE FOLLOWS ----------"}, StringSplitOptions.None).Skip(1)
            ' The backreference makes a line close with the same quote it opened with;
            ' Regex.Unescape then turns the backslash escapes back into characters.
            Dim lines = Regex.Matches(part, "^b(['""])(.*)\1\r?$", RegexOptions.Multiline).Cast(Of Match).Select(Function(m) Regex.Unescape(m.Groups(2).Value)).ToList()
            ' The first empty line ends the headers; if there is none, IndexOf gives -1, Take(-1)
            ' takes nothing and every header lookup returns "".
            Dim headers As String = String.Join(vbLf, lines.Take(lines.IndexOf("")))
            ' Lookup is case-insensitive and takes the first matching line; a header that is
            ' absent yields "" because a failed match's group value is empty.
            Dim header = Function(name As String) Regex.Match(headers, "^" & name & ": (.*)$", RegexOptions.Multiline Or RegexOptions.IgnoreCase).Groups(1).Value
            Dim body As String = String.Join(vbLf, lines.Skip(lines.IndexOf("") + 1))
            ' Base64 bodies are wrapped over several lines, so the line feeds are removed before
            ' decoding and the bytes are read as UTF-8.
            If header("Content-Transfer-Encoding") = "base64" Then body = Encoding.UTF8.GetString(Convert.FromBase64String(body.Replace(vbLf, "")))
            ' Mono writes a subject that is not plain ASCII as =?utf-8?Q?...?=.
            Dim subject As String = Regex.Replace(header("Subject"), "=\?utf-8\?Q\?(.*?)\?=", Function(m) Encoding.UTF8.GetString(
                Regex.Matches(m.Groups(1).Value.Replace("_", " "), "=([0-9A-F]{2})|.").Cast(Of Match).
                    Select(Function(c) If(c.Groups(1).Success, Convert.ToByte(c.Groups(1).Value, 16), CByte(AscW(c.Value(0))))).ToArray()), RegexOptions.IgnoreCase)
            ' Contains lets the address match inside a To header that also carries a display name;
            ' the test is case-sensitive.
            If header("To").Contains(toAddress) Then result.Add(New Mail With {.To = header("To"), .Subject = subject, .Body = body})
        Next
        Return result
    End Function

    ' Stops or starts the account service as tests/services starts it.
    Private Shared Sub WebService(ByVal action As String)
        Dim run As String = Environment.GetEnvironmentVariable("GARVADEX_RUN")
        ' Stopping needs only the state folder; starting passes the service source, its path, port
        ' 8089, the same state folder and the game folder, matching how tests/services starts it.
        Dim args As String = If(action = "stop", "stop """ & run & "/web-sphere""",
            "start 009_sphere/src /sphere 8089 """ & run & "/web-sphere"" dir=""" & Environment.GetEnvironmentVariable("SPHERE_DIR") & """")
        Dim psi As New ProcessStartInfo("bash", "host/web-serve " & args)
        psi.UseShellExecute = False
        ' The script path and the service folder are relative, so the command runs from the
        ' repository root.
        psi.WorkingDirectory = Repo.Root
        Using p As Process = Process.Start(psi)
            p.WaitForExit()
            ' A nonzero exit fails the test here instead of leaving the service in an unknown
            ' state for the assertions that follow.
            Assert.Equal(0, p.ExitCode)
        End Using
    End Sub
#End Region

#Region "registration"
    <Fact>
    Public Sub RegistrationSavedLoadedListedAndSummarized()
        Dim i As CInscription = NewInsc("p")
        ' Save assigns the row's index, so a positive value shows the insert happened.
        Assert.True(i.Index > 0)
        Assert.Contains(Mails(i.Email), Function(m) m.Subject = "Confirmation d'inscription" AndAlso m.Body.Contains("Bienvenue sur Garvadex Ana Lune"))

        Dim byEmail As CInscription = CInscription.GetFromEmail(i.Email)
        Assert.Equal(i.Index, byEmail.Index)
        ' A fresh registration is stored with New = 1 and is not blocked.
        Assert.Equal(New Object() {"p" & Id, "Québec", "Lyra", CInscription.RaceID.Elevorne, CByte(1), False},
                     New Object() {byEmail.Compte, byEmail.Ville, byEmail.Perso, byEmail.Race, byEmail.[New], byEmail.IsBlocked})
        Assert.Equal(i.Index, CInscription.GetFromLogin("p" & Id).Index)
        Assert.Equal(i.Email, CInscription.GetFromIndex(i.Index).Email)
        Assert.Contains(i.Index, byEmail.GetInscIndex())

        ' The argument is an ordering clause; the next assertions check that the returned array
        ' really follows it.
        Dim list As CInscription() = CInscription.GetInscriptions("[index] DESC")
        Assert.Contains(list, Function(x) x.Index = i.Index)
        Assert.Equal(list.Select(Function(x) x.Index).OrderByDescending(Function(x) x), list.Select(Function(x) x.Index))

        ' An existing login is found whatever its case (the page refuses it); an unknown one is not.
        Assert.True(CInscription.CompteExiste("P" & Id))
        Assert.False(CInscription.CompteExiste("nobody" & Id))

        ' With 6 the text holds the personal fields and background; with 1 it leaves out at least
        ' the first name, as the last assertion shows.
        Dim staff As String = byEmail.GetInscriptionText(6)
        Assert.Contains("Prénom : Ana", staff)
        Assert.Contains("Lyra, Élévorne", staff)
        ' The CRLF in the background comes back as <br />.
        Assert.Contains("au nord.<br />Voyageuse.", staff)
        Assert.DoesNotContain("Prénom", byEmail.GetInscriptionText(1))
    End Sub

    <Fact>
    Public Sub AcceptingCreatesTheAccountThenPasswordAndBlockReachIt()
        Dim i As CInscription = NewInsc("a")
        i.Ville = "Montréal"
        i.Save("")
        ' While New is not 0 a save writes no account section.
        Assert.Equal("", Account(i.Compte))

        i.[New] = 0
        ' Setting New to 0 and saving with a message accepts the registration: the account section
        ' is created with the password hash and the message goes into the acceptance mail.
        i.Save("", "Bon background.")
        Assert.Equal("PASSWORD=" & Hash("pw" & Id), Account(i.Compte))
        Assert.Contains(Mails(i.Email), Function(m) m.Subject = "Confirmation d'inscription" AndAlso m.Body.Contains("Acceptation d'inscription") AndAlso m.Body.Contains("Bon background."))
        ' A second save after acceptance appends nothing, so the account string is unchanged.
        i.Save("")
        Assert.Equal("PASSWORD=" & Hash("pw" & Id), Account(i.Compte))

        i = CInscription.GetFromIndex(i.Index)
        i.Password = "new" & Id
        i.Save("")
        i.IsBlocked = True
        i.Save("")
        ' Each change appends its own section in order: the original password, the new password,
        ' then the block state with JAIL=0 and PLEVEL=1.
        Assert.Equal("PASSWORD=" & Hash("pw" & Id) & "|PASSWORD=" & Hash("new" & Id) & "|BLOCK=1,JAIL=0,PLEVEL=1", Account(i.Compte))
        Assert.True(CInscription.GetFromIndex(i.Index).IsBlocked)
        Assert.Equal(CByte(0), CInscription.GetFromIndex(i.Index).[New])
    End Sub

    <Fact>
    Public Sub RefusingMailsThePlayerAndDeletes()
        Dim refused As CInscription = NewInsc("r")
        ' Refusing removes the row and mails the reason; Delete below removes it without the
        ' refusal mail being checked.
        refused.RefuseAccount("Background trop court.")
        Assert.Null(CInscription.GetFromIndex(refused.Index))
        Assert.Contains(Mails(refused.Email), Function(m) m.Subject = "Refus d'inscription" AndAlso m.Body.Contains("Background trop court."))

        Dim deleted As CInscription = NewInsc("d")
        deleted.Delete("")
        Assert.Null(CInscription.GetFromLogin("d" & Id))
    End Sub

    <Fact>
    Public Sub FormBuildsControlsAndSubmitSavesAnswersAndMailsActiveGMs()
        ' A choice question whose right answer is 1, then a written question; both active, so the
        ' form includes them.
        CQuestion.AddQuestion(New CQuestion With {.cquestion = "Choix " & Id, .nanswer = 1, .CChoix1 = "oui", .CChoix2 = "non", .bisactive = True})
        CQuestion.AddQuestion(New CQuestion With {.cquestion = "Texte " & Id, .bisactive = True, .bistextqt = True})
        ' Access 2 makes an active GM whose private address should get the new-registration mail.
        Dim gm As CGM = NewGM("g", NewGroup(2))

        Dim form As New CInscForm
        Assert.NotEmpty(form.Questions)
        ' For question n, counted from 1, the form holds label lblq n and either text box txtq n
        ' or the first radio button rdoq n_1.
        Dim ids = form.Controls.Select(Function(c) c.ID).ToList()
        For n As Integer = 1 To form.Questions.Length
            Assert.Contains("lblq" & n, ids)
            Assert.Contains(If(form.Questions(n - 1).bistextqt, "txtq" & n, "rdoq" & n & "_1"), ids)
        Next
        ' Active questions come choice-first, so question 1 is a choice question while any active
        ' one exists; its first radio is checked and grouped under "1".
        Dim first = DirectCast(form.Controls.First(Function(c) c.ID = "rdoq1_1"), System.Web.UI.WebControls.RadioButton)
        Assert.True(first.Checked)
        Assert.Equal("1", first.GroupName)

        ' Written questions get nanswer 0 and a text, choice questions the first choice, so each
        ' question has exactly one answer.
        form.Answers = form.Questions.Select(Function(q) New CAnswer With {.nquestionid = q.nquestionid,
            .nanswer = If(q.bistextqt, 0, 1), .canswer = If(q.bistextqt, "Réponse " & Id, "")}).ToArray()
        form.Insc = New CInscription With {.Prenom = "Eli", .Nom = "Roc", .Email = "f" & Id & "@player.example", .Compte = "f" & Id, .Password = "x", .Ville = "", .Sexe = "Masculin"}
        ' Submit saves the registration, writes one answer row per question and mails the active
        ' GMs.
        form.Submit("")
        Assert.True(form.Insc.Index > 0)
        Assert.Equal(form.Questions.Length, CAnswer.GetAnswers(form.Insc.Index).Length)
        Assert.Contains(Mails(gm.PrivateEmail), Function(m) m.Subject = "Nouvelle inscription sur Garvadex")
    End Sub
#End Region

#Region "questionnaire"
    <Fact>
    Public Sub QuestionsAddedUpdatedListedAndDrawn()
        For n As Integer = 1 To 10
            ' The padding on the text and on " b " checks that saving trims it; the lookups below
            ' use the trimmed values.
            CQuestion.AddQuestion(New CQuestion With {.cquestion = " Q" & n & " " & Id & " ", .nanswer = 2, .CChoix1 = "a", .CChoix2 = " b ", .bisactive = True})
        Next
        For n As Integer = 1 To 3
            CQuestion.AddQuestion(New CQuestion With {.cquestion = "W" & n & " " & Id, .nanswer = 4, .bisactive = True, .bistextqt = True})
        Next
        ' Left inactive, so it is listed by GetQuestions(False) but not by GetQuestions(True).
        CQuestion.AddQuestion(New CQuestion With {.cquestion = "Off " & Id, .nanswer = 1, .CChoix1 = "a"})

        Dim mine = CQuestion.GetQuestions(False).Where(Function(q) q.cquestion.EndsWith(Id)).ToList()
        ' 10 choice, 3 written and 1 inactive question make 14.
        Assert.Equal(14, mine.Count)
        Dim q1 As CQuestion = mine.First(Function(q) q.cquestion = "Q1 " & Id)
        Assert.Equal("b", q1.CChoix2)
        Assert.Equal(0, mine.First(Function(q) q.cquestion = "W1 " & Id).nanswer)

        q1.cquestion = "Q1 changed " & Id
        q1.nanswer = 1
        ' AddQuestion on a question that already has its id updates that row instead of inserting
        ' a new one.
        CQuestion.AddQuestion(q1)
        Assert.Equal("Q1 changed " & Id, CQuestion.GetQuestion(q1.nquestionid).cquestion)
        Assert.Equal(1, CQuestion.GetQuestion(q1.nquestionid).nanswer)

        Dim active As CQuestion() = CQuestion.GetQuestions(True)
        Assert.DoesNotContain(active, Function(q) q.cquestion = "Off " & Id)
        Assert.Equal(13, active.Count(Function(q) q.cquestion.EndsWith(Id)))
        ' False sorts before True, so active questions are choice ones first, each part by id.
        Assert.Equal(active.OrderBy(Function(q) q.bistextqt).ThenBy(Function(q) q.nquestionid), active)

        ' The draw must return 13 distinct active questions: ten choice questions followed by
        ' three written ones.
        Dim drawn As CQuestion() = CQuestion.GetRandQuestions()
        Assert.Equal(13, drawn.Length)
        Assert.Equal(13, drawn.Select(Function(q) q.nquestionid).Distinct().Count())
        Assert.All(drawn.Take(10), Sub(q) Assert.False(q.bistextqt))
        Assert.All(drawn.Skip(10), Sub(q) Assert.True(q.bistextqt))
        Assert.All(drawn, Sub(q) Assert.Contains(active, Function(a) a.nquestionid = q.nquestionid))
    End Sub

    <Fact>
    Public Sub AnswersWrittenAndReadWithTheirQuestion()
        CQuestion.AddQuestion(New CQuestion With {.cquestion = "Couleur " & Id, .nanswer = 2, .CChoix1 = "rouge", .CChoix2 = "bleu", .bisactive = True})
        CQuestion.AddQuestion(New CQuestion With {.cquestion = "Pourquoi " & Id, .bisactive = True, .bistextqt = True})
        Dim qs = CQuestion.GetQuestions(False).Where(Function(q) q.cquestion.EndsWith(Id)).ToList()
        Dim choice As Integer = qs.First(Function(q) Not q.bistextqt).nquestionid
        Dim i As CInscription = NewInsc("q")

        ' Two answers to the same choice question are kept as two rows; with the right answer
        ' being 2, only the first is good.
        CAnswer.WriteAnswer(New CAnswer With {.nanswer = 2, .ninscid = i.Index, .nquestionid = choice})
        CAnswer.WriteAnswer(New CAnswer With {.nanswer = 1, .ninscid = i.Index, .nquestionid = choice})
        CAnswer.WriteAnswer(New CAnswer With {.canswer = "Pour l'aventure", .ninscid = i.Index, .nquestionid = qs.First(Function(q) q.bistextqt).nquestionid})
        Dim answers As CAnswer() = CAnswer.GetAnswers(i.Index)
        Assert.Equal({True, False, False}, answers.Select(Function(a) a.IsGood))
        Assert.Equal("Couleur " & Id, answers(0).cquestion)
        Assert.Equal("Pour l'aventure", answers(2).canswer)

        answers(1).nanswer = 2
        ' Writing an answer that was read back updates its row, so the second answer turns good.
        CAnswer.WriteAnswer(answers(1))
        Assert.Equal({True, True, False}, CAnswer.GetAnswers(i.Index).Select(Function(a) a.IsGood))
        Dim text As String = i.GetInscriptionText(6)
        ' Good answers are marked in green, and the apostrophe in a written answer is HTML-encoded
        ' as &#39;.
        Assert.Contains("<font color=green>OK</font>", text)
        Assert.Contains("Pour l&#39;aventure", text)
        ' An unknown registration gives an empty array, not Nothing.
        Assert.Empty(CAnswer.GetAnswers(-1))
    End Sub

    <Fact>
    Public Sub ConversionsOfOldAnswers()
        ' ConvertOld: "3;1;2;4;oui;non" in insc.questions becomes four choices and two written answers.
        Dim i As CInscription = NewInsc("c")
        Scalar("UPDATE insc SET questions = @p0 WHERE [index] = @p1", "3;1;2;4;oui;non", i.Index)
        ' The conversion expects every registration in the old form: drop the other tests' new ones.
        Scalar("DELETE FROM insc WHERE questions IS NULL")
        ' Written parts get nanswer 0 with their text in canswer, and the old column is set to
        ' NULL.
        Call New CInscConvert().ConvertOld()
        Assert.Equal({3, 1, 2, 4, 0, 0}, AnswersOf(i.Index).Select(Function(a) a(1)))
        Assert.Equal("oui", Scalar("SELECT canswer FROM qtAnswer WHERE ninscid = @p0 AND nanswer = 0", i.Index))
        Assert.IsType(Of DBNull)(Scalar("SELECT questions FROM insc WHERE [index] = @p0", i.Index))

        ' Convert: after a written answer, choices count again from 1 and written ones go on.
        Dim j As Integer = NewInsc("e").Index
        ' Answers with no question id: a written one, choices 3 and 1, two written ones, then
        ' choice 2.
        For Each n As Integer In {0, 3, 1, 0, 0, 2}
            CAnswer.WriteAnswer(New CAnswer With {.nanswer = n, .canswer = "t", .ninscid = j})
        Next
        Call New CInscConvert().Convert()
        ' Traced: the first written answer is skipped; choices 3 and 1 get questions 1 and 2, the
        ' two written answers continue with 3 and 4, and choice 2, after them, starts again at 1.
        Assert.Equal({1, 2, 3, 4, 1}, AnswersOf(j).Skip(1).Select(Function(a) a(2)))

        ' Convert3: every answer is numbered 1 to 7 in turn, in the table's order.
        Call New CInscConvert().Convert3()
        For Each a In AnswersOf(j)
            ' The expected question is the number of rows before this one, mod 7, plus 1; a row
            ' with 9 rows before it gets 9 mod 7 + 1 = 3.
            Dim before As Integer = CInt(Scalar("SELECT COUNT(*) FROM qtAnswer WHERE nanswerno < @p0", a(0)))
            Assert.Equal(before Mod 7 + 1, a(2))
        Next
    End Sub

    ' (nanswerno, nanswer, nquestionid) of a registration's answers, in order.
    Private Shared Function AnswersOf(ByVal inscid As Integer) As List(Of Integer())
        ' Each entry is {nanswerno, nanswer, nquestionid}, ordered by nanswerno, which is the
        ' order Convert and Convert3 number in.
        Dim result As New List(Of Integer())
        Dim cn As SqlConnection = New CBaseClass().CnGarvadex
        cn.Open()
        Using c As New SqlCommand("SELECT nanswerno, nanswer, nquestionid FROM qtAnswer WHERE ninscid = " & inscid & " ORDER BY nanswerno", cn)
            Using r As SqlDataReader = c.ExecuteReader()
                While r.Read()
                    result.Add({CInt(r(0)), CInt(r(1)), CInt(r(2))})
                End While
            End Using
        End Using
        cn.Close()
        Return result
    End Function
#End Region

#Region "GM team"
    <Fact>
    Public Sub GmCreatedLoadedAndUpdated()
        Dim group As CGMGroup = NewGroup(4)
        Dim gm As CGM = NewGM("m", group)
        Assert.True(gm.Index > 0)
        ' The login is the nickname with "GM" appended.
        Assert.Equal("Nickm" & Id & "GM", gm.Login)
        ' Creating the GM writes one section holding the hashed password and the group's level 4.
        Assert.Equal("PASSWORD=" & Hash("gmpw" & Id) & ",PLEVEL=4", Account(gm.Login))
        Assert.Contains(Mails("m" & Id & "@player.example"), Function(m) m.Subject = "Bienvenue parmi l'équipe de Garvadex" AndAlso m.Body.Contains(gm.Login))

        Assert.Equal(gm.Login, CGM.GetFromIndex(gm.Index).Login)
        ' The nickname lookup ignores case.
        Assert.Equal(gm.Index, CGM.GetFromNickName("nickm" & Id).Index)
        Assert.Equal(gm.Index, CGM.GetFromLogin(gm.Login).Index)
        Assert.Equal("Nickm" & Id, CGM.GetNickName(gm.Index))
        Assert.True(CGM.CompteExiste(gm.Login))
        ' An underscore in a login is a plain character.
        Assert.False(CGM.CompteExiste(gm.Login.Replace("GM", "G_")))
        Assert.Null(CGM.GetFromLogin(gm.Login.Replace("GM", "G_")))
        Assert.Contains(CGM.GetActiveGMs(), Function(g) g.Index = gm.Index)
        Dim shown As CGmDisplay = DirectCast(CGmDisplay.GetGMs(), CGmDisplay()).First(Function(d) d.GmID = gm.Index)
        ' The display name is the group's female title, a space and the nickname.
        Assert.Equal("Gardienne" & Id & " Nickm" & Id, shown.FullName)

        gm.Mission = "Animations"
        ' Changing only the mission appends no account section.
        gm.Save("")
        Dim loaded As CGM = CGM.GetFromIndex(gm.Index)
        Assert.Equal("Animations", loaded.Mission)
        loaded.IsDisabled = True
        loaded.Password = "other" & Id
        loaded.Save("")
        ' Disabling appends a block section that keeps the group's level, and the password change
        ' appends its own section after it.
        Assert.Equal("PASSWORD=" & Hash("gmpw" & Id) & ",PLEVEL=4|BLOCK=1,JAIL=0,PLEVEL=4|PASSWORD=" & Hash("other" & Id), Account(gm.Login))
        Assert.DoesNotContain(CGM.GetActiveGMs(), Function(g) g.Index = gm.Index)
        ' Saving updates the member row instead of adding a second one.
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM tblTeamMember WHERE Login = @p0", gm.Login)))
    End Sub

    <Fact>
    Public Sub GroupsDescriptionsSaveAndDeleteRefusedWhileMembers()
        Dim group As CGMGroup = NewGroup(3)
        CGMGroup.AddDesc(group.PK_TeamType, "Veille sur les joueurs.")
        CGMGroup.AddDesc(group.PK_TeamType, "Répond aux pages.")
        Dim descs As CGMGroup.S_GMDescription() = group.GetDescriptions()
        ' Descriptions come back in the order they were added.
        Assert.Equal({"Veille sur les joueurs.", "Répond aux pages."}, descs.Select(Function(d) d.Desc))
        CGMGroup.RemoveDesc(descs(0).ID)
        Assert.Single(group.GetDescriptions())
        CGMGroup.RemoveAll(group.PK_TeamType)
        Assert.Empty(group.GetDescriptions())
        ' The name is the male title, a comma and space, then the female title.
        Assert.Equal("Gardien" & Id & ", Gardienne" & Id, CGMGroup.GetGroupName(group.PK_TeamType))
        Dim groups As CGMGroup() = CGMGroup.GetGroups()
        Assert.Contains(groups, Function(g) g.PK_TeamType = group.PK_TeamType)
        ' Groups are listed by in-game level, highest first.
        Assert.Equal(groups.OrderByDescending(Function(g) g.InGameAccess).Select(Function(g) g.InGameAccess), groups.Select(Function(g) g.InGameAccess))

        ' Saving the group pushes its level to its members' accounts.
        Dim gm As CGM = NewGM("s", group)
        group.InGameAccess = 5
        group.Save("")
        Assert.Equal(5, CGMGroup.GetGroup(group.PK_TeamType).InGameAccess)
        ' Saving the group appends an unblocked section with the new level to the member's
        ' account.
        Assert.EndsWith("|BLOCK=0,JAIL=0,PLEVEL=5", Account(gm.Login))
        ' With the service running the change is written at once, so nothing waits in
        ' AccountsUpdate.
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM AccountsUpdate WHERE Login = @p0", gm.Login)))

        ' A group with members is not deleted; the error names the rule and the group stays in
        ' place.
        Dim ex As Exception = Assert.ThrowsAny(Of Exception)(Sub() group.Delete(""))
        Assert.Contains("le groupe doit être vide", ex.Message)
        Assert.NotNull(CGMGroup.GetGroup(group.PK_TeamType))
        Dim empty As CGMGroup = NewGroup(1)
        empty.Delete("")
        Assert.Null(CGMGroup.GetGroup(empty.PK_TeamType))
    End Sub
#End Region

#Region "staff applications, player file"
    <Fact>
    Public Sub StaffApplicationRatedAcceptedWithTokenMail()
        Dim i As CInscription = NewInsc("s")
        Dim sent As New Cformulaire With {.Compte = i.Compte, .Interet = "Aider", .Temps = "Soir", .Implication = "Forte",
            .Rang = Cformulaire.ConnectionTime.Soir, .AutresServeurs = "Aucun", .Experience = "GM ailleurs"}
        sent.Save()
        Dim listed As Cformulaire = Cformulaire.GetFormulaires().Single(Function(f) f.Compte = i.Compte)
        Dim f1 As Cformulaire = Cformulaire.GetFormulaire(listed.ID)
        ' The enum value of Soir is stored and read back as 3.
        Assert.Equal(New Object() {"Aider", "Soir", 3, "GM ailleurs"}, New Object() {f1.Interet, f1.Temps, f1.Rang, f1.Experience})

        f1.AddFormulaireNote(1, "Bien", 3)
        f1.AddFormulaireNote(2, "Très bien", 5)
        ' Notes are keyed by their first argument, so this call replaces the first note instead of
        ' adding a third.
        f1.AddFormulaireNote(1, "Mieux", 4)
        Assert.Equal(2, f1.GetFormulaireNotes().Length)
        Assert.Equal("Mieux", f1.GetFormulaireNote(1).Note)
        Assert.Null(f1.GetFormulaireNote(3))
        ' The average covers only the current notes: (4 + 5) / 2 = 4.5; the replaced 3 no longer
        ' counts.
        Assert.Equal(4.5F, f1.Moyenne)

        Dim group As CGMGroup = NewGroup(2)
        ' Accepting takes the form off the open list, though it can still be read by id, and mails
        ' a link built on the given base URL.
        Cformulaire.AcceptForm(f1, group.PK_TeamType, "http://site.example")
        Assert.DoesNotContain(Cformulaire.GetFormulaires(), Function(f) f.ID = f1.ID)
        Assert.Equal(f1.ID, Cformulaire.GetFormulaire(f1.ID).ID)
        Dim mail As Mail = Mails(i.Email).Single(Function(m) m.Subject = "Bienvenue dans l'équipe de Garvadex !")
        Assert.Contains("en tant que Gardien" & Id & ", Gardienne" & Id, mail.Body)
        ' The token is 16 word characters, closed by the quote that ends the link's attribute.
        Dim token As String = Regex.Match(mail.Body, "http://site\.example/AcceptForm\.aspx\?token=(\w{16})""").Groups(1).Value

        Dim t As New CFormulaireToken
        Assert.True(t.TokenExist(token))
        t.GetFromToken(token)
        ' The token maps back to the applicant's registration and the chosen group.
        Assert.Equal({i.Index, group.PK_TeamType}, {t.InscID, t.TeamTypeID})
        t.DeleteToken(token)
        Assert.False(t.TokenExist(token))
    End Sub

    <Fact>
    Public Sub PlayerFileNotesAndWarnings()
        Dim d As New CDossier With {.JoueurID = NewInsc("f").Index}
        d.PostNote("GMa", "Joueur poli.")
        d.PostAvert("GMb", "Langage.")
        Dim read As New CDossier
        read.GetFrom(d.JoueurID)
        Dim note As CNote = read.Notes.Cast(Of CNote).Single()
        Dim avert As CAvert = read.Averts.Cast(Of CAvert).Single()
        Assert.Equal({"GMa", "Joueur poli.", "GMb", "Langage."}, {note.GMNom, note.Note, avert.GMNom, avert.Note})
        ' The warning is dated when posted; five minutes allows for a slow run.
        Assert.True(Math.Abs((avert.Date - Date.Now).TotalMinutes) < 5)

        CDossier.DeleteNote(note.ID)
        CDossier.DeleteAvert(avert.ID)
        Dim after As New CDossier
        after.GetFrom(d.JoueurID)
        Assert.Empty(after.Notes)
        Assert.Empty(after.Averts)
    End Sub
#End Region

#Region "in-game accounts"
    <Fact>
    Public Sub AccountChangesReachTheFileOrWaitWhileTheServiceIsDown()
        Dim login As String = "acct" & Id
        Dim sa As New CSphereAccount
        sa.CreateAccount(login, "one", "2")
        sa.SetPassword(login, "two")
        ' The jail argument is left out; the section shows it written as 0.
        sa.SetAccountState(login, True, , 2)
        ' Each of the three calls appends its own section: the creation with level 2, the new
        ' password, then the block state.
        Assert.Equal("PASSWORD=" & Hash("one") & ",PLEVEL=2|PASSWORD=" & Hash("two") & "|BLOCK=1,JAIL=0,PLEVEL=2", Account(login))

        WebService("stop")
        Try
            sa.SetPassword(login, "three")
            sa.SetAccountState(login, False, True, 1)
            ' While the service is down, each change is queued as a row in AccountsUpdate instead
            ' of reaching the file.
            Assert.Equal(2, CInt(Scalar("SELECT COUNT(*) FROM AccountsUpdate WHERE Login = @p0", login)))
            ' The refresh fails while the service is down and keeps the queue.
            Assert.False(New CSphereAccount()._RefreshAccount())
        Finally
            ' Restarting in Finally keeps the service up for later tests even when an assertion
            ' above fails.
            WebService("start")
        End Try
        Assert.True(New CSphereAccount()._RefreshAccount())
        ' After the restart the queued changes are written in the order they were made, and the
        ' queue is emptied.
        Assert.EndsWith("|PASSWORD=" & Hash("three") & "|BLOCK=0,JAIL=1,PLEVEL=1", Account(login))
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM AccountsUpdate WHERE Login = @p0", login)))
    End Sub
#End Region
End Class
