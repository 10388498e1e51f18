''' <summary>
''' One row of qtAnswer, joined with its question's text and expected answer from qtQuestion.
''' GetAnswers reads every answer for a ninscid value and marks as good those that match the
''' question's expected answer number. WriteAnswer saves a single answer, inserting it when
''' nanswerno is 0 and otherwise updating the row with that number.
''' </summary>
Public Class CAnswer
    Private xnanswerno As Integer
    Private xnanswer As Integer
    Private xcanswer As String
    Private xninscid As Integer
    Private xnquestionid As Integer
    Private xcquestion As String
    Private xIsGood As Boolean

    Public Property cquestion() As String
        Get
            Return xcquestion
        End Get
        Set(ByVal value As String)
            xcquestion = value
        End Set
    End Property
    Public Property nanswerno() As Integer
        Get
            Return xnanswerno
        End Get
        Set(ByVal value As Integer)
            xnanswerno = value
        End Set
    End Property
    Public Property nanswer() As Integer
        Get
            Return xnanswer
        End Get
        Set(ByVal value As Integer)
            xnanswer = value
        End Set
    End Property
    Public Property canswer() As String
        Get
            Return xcanswer
        End Get
        Set(ByVal value As String)
            xcanswer = value
        End Set
    End Property
    Public Property ninscid() As Integer
        Get
            Return xninscid
        End Get
        Set(ByVal value As Integer)
            xninscid = value
        End Set
    End Property
    Public Property nquestionid() As Integer
        Get
            Return xnquestionid
        End Get
        Set(ByVal value As Integer)
            xnquestionid = value
        End Set
    End Property
    Public Shared Function GetAnswers(ByVal inscid As Integer) As CAnswer()
        ' Starts as an empty array, so a ninscid with no rows returns a zero-length array rather
        ' than Nothing. Each row then grows the array by one through ReDim Preserve and fills the
        ' new last slot.
        GetAnswers = New CAnswer() {}
        Dim mDBase As New CBaseClass
        Dim mSqlCommand As New SqlClient.SqlCommand

        mSqlCommand.CommandText = "SELECT [qtAnswer].nanswerno, [qtAnswer].nanswer, [qtAnswer].canswer, [qtAnswer].nquestionid, [qtQuestion].nanswer, [qtQuestion].cquestion FROM [qtAnswer] INNER JOIN [qtQuestion] ON [qtAnswer].nquestionid = [qtQuestion].nquestionid WHERE ninscid = @ninscid"
        mSqlCommand.Parameters.AddWithValue("@ninscid", inscid)
        mSqlCommand.Connection = mDBase.CnGarvadex

        mDBase.CnGarvadex.Open()
        Dim reader As SqlClient.SqlDataReader
        Dim ianswer As CAnswer
        reader = mSqlCommand.ExecuteReader
        Do While reader.Read
            ianswer = New CAnswer
            ianswer.nanswerno = reader.Item(0)
            ianswer.nanswer = reader.Item(1)
            ' Concatenating with "" turns a DBNull canswer into an empty string before Trim runs.
            ' The question text at column 5 is handled the same way.
            ianswer.canswer = (reader.Item(2) & "").Trim
            ianswer.ninscid = inscid
            ianswer.nquestionid = reader.Item(3)
            ' Column 1 is the stored answer and column 4 is the question's expected answer. If the
            ' stored answer is 3 and the expected answer is 3, IsGood becomes True. An answer of 0
            ' is never good, even when the expected value is 0.
            If ianswer.nanswer > 0 Then
                If CInt(reader.Item(4)) = ianswer.nanswer Then ianswer.IsGood = True
            End If
            ianswer.cquestion = (reader.Item(5) & "").Trim

            ReDim Preserve GetAnswers(UBound(GetAnswers) + 1)
            GetAnswers.SetValue(ianswer, UBound(GetAnswers))
        Loop
        mDBase.CnGarvadex.Close()
    End Function
    Public Property IsGood() As Boolean
        Get
            Return xIsGood
        End Get
        Set(ByVal value As Boolean)
            xIsGood = value
        End Set
    End Property
    ''' <summary>
    ''' When nanswerno is 0, a new row is inserted; otherwise the row with that nanswerno is
    ''' updated. The new row's number is not read back, so the passed object keeps nanswerno 0 and a
    ''' second call inserts another row.
    ''' </summary>
    Public Shared Sub WriteAnswer(ByVal a As CAnswer)
        Dim mBase As New CBaseClass
        Dim mSqlCommand As New SqlClient.SqlCommand

        If a.nanswerno = 0 Then
            mSqlCommand.CommandText = "INSERT INTO [qtAnswer] (nanswer, canswer, ninscid, nquestionid) VALUES (@nanswer, @canswer, @ninscid, @nquestionid)"
        Else
            mSqlCommand.CommandText = "UPDATE [qtAnswer] SET nanswer = @nanswer, canswer = @canswer, ninscid = @ninscid, nquestionid = @nquestionid WHERE nanswerno = @nanswerno"
            mSqlCommand.Parameters.AddWithValue("@nanswerno", a.nanswerno)
        End If

        mSqlCommand.Connection = mBase.CnGarvadex

        mSqlCommand.Parameters.AddWithValue("@nanswer", a.nanswer)
        ' Appending "" means a Nothing canswer is sent as an empty string.
        mSqlCommand.Parameters.AddWithValue("@canswer", a.canswer & "")
        mSqlCommand.Parameters.AddWithValue("@ninscid", a.ninscid)
        mSqlCommand.Parameters.AddWithValue("@nquestionid", a.nquestionid)

        mBase.CnGarvadex.Open()
        mSqlCommand.ExecuteNonQuery()

        mBase.CnGarvadex.Close()
    End Sub
End Class
