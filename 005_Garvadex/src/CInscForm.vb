' Builds a registration form as a flat list of web controls from a random set of questions. On
' submit it stores the registration and its answers, then mails the active GMs. The constructor
' fills Questions and Controls. Submit relies on the caller having set Insc and filled Answers,
' since nothing in this class assigns them. Control IDs number questions by position from 1.
Imports System.Web.UI

Public Class CInscForm
    Public Questions() As CQuestion
    Public Answers(-1) As CAnswer
    Public Insc As CInscription
    ''' <summary>
    ''' AddControl appends in build order: for each question its label, then either one text box or
    ''' its radio buttons.
    ''' </summary>
    Public Controls(-1) As WebControls.WebControl

    Public Sub New()
        Questions = CQuestion.GetRandQuestions()

        ' ne mettre aucune protection sur les controles generes
        ' parce qu'ils ne sauvegardent pas d'etat de toute facon
        ' on va les utiliser qu'une fois apres avoir ete modifies
        Dim i As Integer = 0
        For Each q As CQuestion In Questions
            i += 1
            Dim l As New WebControls.Label
            l.ID = "lblq" & i
            ' TabIndex holds nquestionid on every control of this question, so all of them share
            ' the value that links input back to the question.
            l.TabIndex = q.nquestionid
            l.Text = "<hr><b>Question " & i & "</b><br /><i>" & _
                q.cquestion & "</i><br />"
            AddControl(l)

            If q.bistextqt Then
                Dim t As New WebControls.TextBox
                t.ID = "txtq" & i
                t.MaxLength = 1000
                t.TextMode = WebControls.TextBoxMode.MultiLine
                t.Height = WebControls.Unit.Parse("100px")
                t.Width = WebControls.Unit.Parse("550px")
                t.TabIndex = q.nquestionid
                AddControl(t)
            Else
                ' One radio button is made per non-empty choice, with ID rdoq{i}_{k} where k is
                ' the choice slot 1 to 6, so a missing choice leaves a gap in k. GroupName is the
                ' question number, which makes the buttons of one question exclude each other.
                ' Only choice 1 starts checked, so if CChoix1 is empty none is checked.
                If q.CChoix1 <> "" Then
                    Dim c As New WebControls.RadioButton
                    c.ID = "rdoq" & i & "_1"
                    c.Checked = True
                    c.Text = q.CChoix1 & "<br />"
                    c.GroupName = i
                    c.TabIndex = q.nquestionid
                    AddControl(c)
                End If
                If q.CChoix2 <> "" Then
                    Dim c As New WebControls.RadioButton
                    c.ID = "rdoq" & i & "_2"
                    c.Checked = False
                    c.Text = q.CChoix2 & "<br />"
                    c.GroupName = i
                    c.TabIndex = q.nquestionid
                    AddControl(c)
                End If
                If q.CChoix3 <> "" Then
                    Dim c As New WebControls.RadioButton
                    c.ID = "rdoq" & i & "_3"
                    c.Checked = False
                    c.Text = q.CChoix3 & "<br />"
                    c.GroupName = i
                    c.TabIndex = q.nquestionid
                    AddControl(c)
                End If
                If q.CChoix4 <> "" Then
                    Dim c As New WebControls.RadioButton
                    c.ID = "rdoq" & i & "_4"
                    c.Checked = False
                    c.Text = q.CChoix4 & "<br />"
                    c.GroupName = i
                    c.TabIndex = q.nquestionid
                    AddControl(c)
                End If
                If q.CChoix5 <> "" Then
                    Dim c As New WebControls.RadioButton
                    c.ID = "rdoq" & i & "_5"
                    c.Checked = False
                    c.Text = q.CChoix5 & "<br />"
                    c.GroupName = i
                    c.TabIndex = q.nquestionid
                    AddControl(c)
                End If
                If q.CChoix6 <> "" Then
                    Dim c As New WebControls.RadioButton
                    c.ID = "rdoq" & i & "_6"
                    c.Checked = False
                    c.Text = q.CChoix6 & "<br />"
                    c.GroupName = i
                    c.TabIndex = q.nquestionid
                    AddControl(c)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Insc.Save runs first because it provides Insc.Index, which every answer needs as ninscid
    ''' before WriteAnswer. Mail comes last, so a mail failure cannot undo the saved data.
    ''' </summary>
    Public Sub Submit(ByVal cempno As String)
        'Réponse
        Insc.Save(cempno, "")

        ' Inscrire les réponses
        For i As Integer = 0 To Answers.Length - 1
            Answers(i).ninscid = Insc.Index
        Next
        For Each a As CAnswer In Answers
            CAnswer.WriteAnswer(a)
        Next

        ' Envoyer un courriel aux GMs actifs
        Try
            For Each gm As CGM In CGM.GetActiveGMs
                Try
                    ' The public address is used when it is non-blank after trimming, else the
                    ' private one; IIf evaluates both branches and returns an Object that is
                    ' converted to String.
                    Dim To_Address As String = IIf(gm.PublicEmail.Trim <> "", _
                        gm.PublicEmail, gm.PrivateEmail)
                    Dim newgm As New CMail
                    newgm.Send(To_Address, _
                               "Nouvelle inscription sur Garvadex", _
                               "Une nouvelle inscription à été reçue sur " & _
                               "le site de " & _
                               "<a href=""http://www.garvadex.example/"" target=""_blank"">" & _
                               "Garvadex</a>. Vous pouvez vous connecter " & _
                               "dans la section <b>Votre compte</b> " & _
                               "pour la consulter.", True)
                Catch ex As Exception
                    ' A failure for one GM is reported along with the smtpserver setting, and the
                    ' loop moves on to the next GM.
                    Garvadex.Core.ErrorMessageReporter.ReportError( _
                            System.Configuration.ConfigurationManager. _
                                        AppSettings("smtpserver"), ex)
                End Try
            Next
        Catch ex As Exception
            ' The outer handler catches failures outside the per-GM block, such as loading the
            ' active GMs; by then the registration and answers are already saved.
            Garvadex.Core.ErrorMessageReporter.ReportError( _
                    System.Configuration.ConfigurationManager. _
                                AppSettings("smtpserver"), ex)
        End Try
    End Sub

    ''' <summary>
    ''' Grows Controls by one slot per call (length n becomes bounds 0..n) and stores c at the new
    ''' last index, which keeps build order.
    ''' </summary>
    Public Sub AddControl(ByVal c As Control)
        ReDim Preserve Controls(Controls.Length)
        Controls(UBound(Controls)) = c
    End Sub

End Class
