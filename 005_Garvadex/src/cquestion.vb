' Reads, randomly samples and saves rows of the qtQuestion table as CQuestion objects. Each shared
' method builds its own CBaseClass, points a SqlCommand at its CnGarvadex connection, opens it,
' runs its SQL and closes it. Readers copy columns into the properties, trimming text and turning
' NULL choices into empty strings. GetRandQuestions first collects the ids of active questions of
' each kind, then picks up to ten non-text and three text ids, then fetches each chosen row with
' one reused parameterised query. AddQuestion inserts when the id is zero or less and updates the
' matching row otherwise.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient

Public Class CQuestion

    Private xnquestionid As Integer
    Public Property nquestionid() As Integer
        Get
            Return Me.xnquestionid
        End Get
        Set(ByVal value As Integer)
            Me.xnquestionid = value
        End Set
    End Property

    Private xcquestion As String
    Public Property cquestion() As String
        Get
            Return Me.xcquestion
        End Get
        Set(ByVal value As String)
            Me.xcquestion = value
        End Set
    End Property

    ''' <summary>
    ''' AddQuestion writes 0 here in place of this value whenever bistextqt is set.
    ''' </summary>
    Private xnanswer As Integer
    Public Property nanswer() As Integer
        Get
            Return Me.xnanswer
        End Get
        Set(ByVal value As Integer)
            Me.xnanswer = value
        End Set
    End Property

    Private xcchoix1 As String
    Public Property CChoix1() As String
        Get
            ' Appending "" turns an unset (Nothing) field into an empty string, so callers such as
            ' AddQuestion can call Trim on any choice without first setting it.
            Return Me.xcchoix1 & ""
        End Get
        Set(ByVal value As String)
            Me.xcchoix1 = value
        End Set
    End Property

    Private xcchoix2 As String
    Public Property CChoix2() As String
        Get
            Return Me.xcchoix2 & ""
        End Get
        Set(ByVal value As String)
            Me.xcchoix2 = value
        End Set
    End Property

    Private xcchoix3 As String
    Public Property CChoix3() As String
        Get
            Return Me.xcchoix3 & ""
        End Get
        Set(ByVal value As String)
            Me.xcchoix3 = value
        End Set
    End Property

    Private xcchoix4 As String
    Public Property CChoix4() As String
        Get
            Return Me.xcchoix4 & ""
        End Get
        Set(ByVal value As String)
            Me.xcchoix4 = value
        End Set
    End Property

    Private xcchoix5 As String
    Public Property CChoix5() As String
        Get
            Return Me.xcchoix5 & ""
        End Get
        Set(ByVal value As String)
            Me.xcchoix5 = value
        End Set
    End Property

    Private xcchoix6 As String
    Public Property CChoix6() As String
        Get
            Return Me.xcchoix6 & ""
        End Get
        Set(ByVal value As String)
            Me.xcchoix6 = value
        End Set
    End Property

    Private xbisactive As Boolean
    Public Property bisactive() As Boolean
        Get
            Return Me.xbisactive
        End Get
        Set(ByVal value As Boolean)
            Me.xbisactive = value
        End Set
    End Property

    ''' <summary>
    ''' GetQuestions(True) sorts on this flag so rows with 0 come before rows with 1, and
    ''' GetRandQuestions draws the two groups separately.
    ''' </summary>
    Private xbistextqt As Boolean
    Public Property bistextqt() As Boolean
        Get
            Return Me.xbistextqt
        End Get
        Set(ByVal value As Boolean)
            Me.xbistextqt = value
        End Set
    End Property

    Public Shared Function GetQuestions(ByVal onlyactive As Boolean) As CQuestion()
        ' Starting from an empty array rather than Nothing means a query with no rows returns a
        ' zero-length array.
        Dim questions As CQuestion() = {}
        Dim cnBase As CBaseClass = New CBaseClass()
        Dim cmdSql As SqlCommand = New SqlCommand()
        If onlyactive Then
            ' Active rows only, with all bistextqt = 0 rows first, each group ordered by id.
            cmdSql.CommandText = "SELECT nquestionid, cquestion, nanswer, cchoix1, cchoix2, cchoix3, cchoix4, cchoix5, cchoix6, bisactive, bistextqt FROM [qtQuestion] WHERE bisactive = 1 ORDER BY bistextqt, nquestionid"
        Else
            ' No ORDER BY here, so the row order is whatever the server returns.
            cmdSql.CommandText = "SELECT nquestionid, cquestion, nanswer, cchoix1, cchoix2, cchoix3, cchoix4, cchoix5, cchoix6, bisactive, bistextqt FROM [qtQuestion]"
        End If
        cmdSql.Connection = cnBase.CnGarvadex
        cnBase.CnGarvadex.Open()
        Dim ardr As SqlDataReader = cmdSql.ExecuteReader()
        While ardr.Read()
            Dim q As CQuestion = New CQuestion()
            q.nquestionid = ardr(0)
            q.cquestion = ardr(1).Trim()
            q.nanswer = ardr(2)
            ' Concatenating "" first turns a NULL column into an empty string before Trim, so a
            ' missing choice reads as "".
            q.CChoix1 = (ardr(3) & "").Trim()
            q.CChoix2 = (ardr(4) & "").Trim()
            q.CChoix3 = (ardr(5) & "").Trim()
            q.CChoix4 = (ardr(6) & "").Trim()
            q.CChoix5 = (ardr(7) & "").Trim()
            q.CChoix6 = (ardr(8) & "").Trim()
            q.bisactive = ardr(9)
            q.bistextqt = ardr(10)
            ' Grows the array by one slot: with 3 rows stored, Length is 3, ReDim gives upper
            ' bound 3 (four slots) and the next line fills index 3.
            ReDim Preserve questions(questions.Length)
            questions(UBound(questions)) = q
        End While
        cnBase.CnGarvadex.Close()
        Return questions
    End Function

    Public Shared Function GetRandQuestions() As CQuestion()
        Dim arrIntQuestions As ArrayList = New ArrayList()
        Dim arrTxtQuestions As ArrayList = New ArrayList()
        Dim questions As CQuestion() = {}
        Dim cnBase As CBaseClass = New CBaseClass()
        Dim cmdSql As SqlCommand = New SqlCommand()
        Dim ardr As SqlDataReader = Nothing
        ' Reused both as the drawn id in the sampling loops and as the loop variable of the two
        ' For Each loops below.
        Dim qID As Integer
        'Load all the IDs for the questions (both intelligence and text based questions)
        cmdSql.Connection = cnBase.CnGarvadex
        cnBase.CnGarvadex.Open()
        ' The Finally block closes the reader and the connection even when a query throws partway
        ' through.
        Try
        cmdSql.CommandText = "SELECT nquestionid FROM [qtQuestion] WHERE bisactive = 1 AND bistextqt = 0"
        ardr = cmdSql.ExecuteReader()
        While ardr.Read
            arrIntQuestions.Add(CInt(ardr(0)))
        End While
        ' The reader must be closed before the same command runs another query on this connection.
        ardr.Close()
        cmdSql.CommandText = "SELECT nquestionid FROM [qtQuestion] WHERE bisactive = 1 AND bistextqt = 1"
        ardr = cmdSql.ExecuteReader()
        While ardr.Read
            arrTxtQuestions.Add(CInt(ardr(0)))
        End While
        ardr.Close()
        'Randomly select 10 intelligence based questions
        Dim arrChosenIntQuestions As ArrayList = New ArrayList()
        ' With fewer than ten ids every one is taken, in the order read; the sampling below only
        ' runs with ten or more.
        If arrIntQuestions.Count < 10 Then
            arrChosenIntQuestions = arrIntQuestions
        Else
            ' Draws until ten distinct ids are held; a draw that repeats an id already chosen is
            ' discarded, so the number of draws varies from run to run.
            Do Until arrChosenIntQuestions.Count = 10
                ' Rnd lies in [0, 1), so the scaled value is an index from 0 to Count - 1. With 25
                ' ids, Rnd = 0.5 gives Int(12.5) = 12.
                Dim ri As Integer = CInt(Int(Rnd() * arrIntQuestions.Count))
                qID = arrIntQuestions.Item(ri)
                If Not arrChosenIntQuestions.Contains(qID) Then
                    arrChosenIntQuestions.Add(qID)
                End If
            Loop
        End If
        'Randomly select 3 text questions
        Dim arrChosenTxtQuestions As ArrayList = New ArrayList()
        ' Same rule as above with a limit of three: fewer than three text ids means all of them
        ' are used.
        If arrTxtQuestions.Count < 3 Then
            arrChosenTxtQuestions = arrTxtQuestions
        Else
            Do Until arrChosenTxtQuestions.Count = 3
                Dim rt As Integer = CInt(Int(Rnd() * arrTxtQuestions.Count))
                qID = arrTxtQuestions.Item(rt)
                If Not arrChosenTxtQuestions.Contains(qID) Then
                    arrChosenTxtQuestions.Add(qID)
                End If
            Loop
        End If
        'Load the selected question details
        cmdSql.CommandText = "SELECT cquestion, nanswer, cchoix1, cchoix2, cchoix3, cchoix4, cchoix5, cchoix6 FROM [qtQuestion] WHERE nquestionid = @nquestionid"
        ' Added once with a placeholder value; each loop below overwrites it, so the same command
        ' serves every chosen id.
        cmdSql.Parameters.AddWithValue("@nquestionid", 0)
        ' Non-text questions are fetched first, so in the result they come before the text ones,
        ' each in the order the ids were chosen.
        For Each qID In arrChosenIntQuestions
            Dim q As CQuestion
            cmdSql.Parameters(0).Value = qID
            ' An id with no matching row adds nothing, so the result can hold fewer than the
            ' chosen count.
            ardr = cmdSql.ExecuteReader()
            While ardr.Read
                q = New CQuestion()
                q.nquestionid = qID
                q.cquestion = ardr(0).Trim()
                q.nanswer = ardr(1)
                q.CChoix1 = (ardr(2) & "").Trim()
                q.CChoix2 = (ardr(3) & "").Trim()
                q.CChoix3 = (ardr(4) & "").Trim()
                q.CChoix4 = (ardr(5) & "").Trim()
                q.CChoix5 = (ardr(6) & "").Trim()
                q.CChoix6 = (ardr(7) & "").Trim()
                ' These two flags are not selected; they are set from how the id was chosen, since
                ' every id here came from the bisactive = 1 AND bistextqt = 0 query.
                q.bisactive = True
                q.bistextqt = False
                ReDim Preserve questions(questions.Length)
                questions(UBound(questions)) = q
            End While
            ' Closed per id so the next ExecuteReader on the command can run.
            ardr.Close()
        Next
        For Each qID In arrChosenTxtQuestions
            Dim q As CQuestion
            cmdSql.Parameters(0).Value = qID
            ardr = cmdSql.ExecuteReader()
            While ardr.Read
                q = New CQuestion()
                q.nquestionid = qID
                q.cquestion = ardr(0).Trim()
                q.nanswer = ardr(1)
                q.CChoix1 = (ardr(2) & "").Trim()
                q.CChoix2 = (ardr(3) & "").Trim()
                q.CChoix3 = (ardr(4) & "").Trim()
                q.CChoix4 = (ardr(5) & "").Trim()
                q.CChoix5 = (ardr(6) & "").Trim()
                q.CChoix6 = (ardr(7) & "").Trim()
                q.bisactive = True
                ' Ids in this loop came from the bistextqt = 1 query, hence True here.
                q.bistextqt = True
                ReDim Preserve questions(questions.Length)
                questions(UBound(questions)) = q
            End While
            ardr.Close()
        Next
        Finally
            ' Covers a reader left open when an exception leaves one of the loops early.
            If ardr IsNot Nothing Then ardr.Close()
            cnBase.CnGarvadex.Close()
        End Try
        ' At most ten non-text questions followed by at most three text questions.
        Return questions
    End Function

    Public Shared Sub AddQuestion(ByVal q As CQuestion)
        Dim cnBase As CBaseClass = New CBaseClass()
        Dim cmdSql As SqlCommand = New SqlCommand()
        ' An id of zero or less marks a new row, which is inserted; any positive id updates that
        ' row.
        If (q.nquestionid <= 0) Then
            cmdSql.CommandText = "INSERT INTO [qtQuestion] (cquestion, nanswer, cchoix1, cchoix2, cchoix3, cchoix4, cchoix5, cchoix6, bisactive, bistextqt) VALUES (@cquestion, @nanswer, @cchoix1, @cchoix2, @cchoix3, @cchoix4, @cchoix5, @cchoix6, @bisactive, @bistextqt)"
        Else
            cmdSql.CommandText = "UPDATE [qtQuestion] SET cquestion = @cquestion, nanswer = @nanswer, cchoix1 = @cchoix1, cchoix2 = @cchoix2, cchoix3 = @cchoix3, cchoix4 = @cchoix4, cchoix5 = @cchoix5, cchoix6 = @cchoix6, bisactive = @bisactive, bistextqt = @bistextqt WHERE nquestionid = " & q.nquestionid
        End If
        cmdSql.Connection = cnBase.CnGarvadex
        cmdSql.Parameters.AddWithValue("@cquestion", q.cquestion.Trim())
        ' Text questions always store 0 as the answer, whatever nanswer holds.
        If (q.bistextqt) Then
            cmdSql.Parameters.AddWithValue("@nanswer", CInt("0"))
        Else
            cmdSql.Parameters.AddWithValue("@nanswer", q.nanswer)
        End If
        ' The choice getters never return Nothing, so Trim here works on unset choices too.
        cmdSql.Parameters.AddWithValue("@cchoix1", q.CChoix1.Trim())
        cmdSql.Parameters.AddWithValue("@cchoix2", q.CChoix2.Trim())
        cmdSql.Parameters.AddWithValue("@cchoix3", q.CChoix3.Trim())
        cmdSql.Parameters.AddWithValue("@cchoix4", q.CChoix4.Trim())
        cmdSql.Parameters.AddWithValue("@cchoix5", q.CChoix5.Trim())
        cmdSql.Parameters.AddWithValue("@cchoix6", q.CChoix6.Trim())
        cmdSql.Parameters.AddWithValue("@bisactive", q.bisactive)
        cmdSql.Parameters.AddWithValue("@bistextqt", q.bistextqt)
        ' The connection is opened only after the SQL and all parameters are in place.
        cnBase.CnGarvadex.Open()
        cmdSql.ExecuteNonQuery()
        cnBase.CnGarvadex.Close()
    End Sub

    Public Sub Update()

    End Sub

    Public Shared Function GetQuestion(ByVal questionid As Integer) As CQuestion
        ' Stays Nothing when no row has this id.
        Dim q As CQuestion = Nothing
        Dim cnBase As CBaseClass = New CBaseClass()
        Dim cmdSql As SqlCommand = New SqlCommand()
        cmdSql.CommandText = "SELECT nquestionid, cquestion, nanswer, cchoix1, cchoix2, cchoix3, cchoix4, cchoix5, cchoix6, bisactive, bistextqt FROM [qtQuestion] WHERE nquestionid = " & questionid
        cmdSql.Connection = cnBase.CnGarvadex
        cnBase.CnGarvadex.Open()
        Dim ardr As SqlDataReader = cmdSql.ExecuteReader()
        ' Every row read overwrites q, so if several rows matched the last one would be returned.
        While ardr.Read()
            q = New CQuestion()
            q.nquestionid = ardr(0)
            q.cquestion = CStr(ardr(1)).Trim()
            q.nanswer = ardr(2)
            q.CChoix1 = (ardr(3) & "").Trim()
            q.CChoix2 = (ardr(4) & "").Trim()
            q.CChoix3 = (ardr(5) & "").Trim()
            q.CChoix4 = (ardr(6) & "").Trim()
            q.CChoix5 = (ardr(7) & "").Trim()
            q.CChoix6 = (ardr(8) & "").Trim()
            q.bisactive = ardr(9)
            q.bistextqt = ardr(10)
        End While
        cnBase.CnGarvadex.Close()
        Return q
    End Function

End Class
