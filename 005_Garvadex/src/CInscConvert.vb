' Conversion routines over the registration data: ConvertOld moves semicolon-packed answers from
' insc.questions into separate CAnswer rows, while Convert3 and Convert renumber
' qtAnswer.nquestionid. Each routine first reads every row it needs into an ArrayList, then issues
' its updates. In the two renumbering routines the reader is closed before any update runs on the
' same open connection. Those two routines reuse one command and swap parameter values per row.
' Convert3 and Convert write the same column with different numbering, so whichever runs last
' decides the stored values.
Imports System.Data.SqlClient

Public Class CInscConvert
    Public Sub ConvertOld()
        Dim cmd As SqlCommand
        Dim dr As SqlDataReader
        Dim arr As New ArrayList

        ' les réponses ... laisser la classe répondre
        Dim GarvadexObj As New CBaseClass
        cmd = New SqlCommand
        cmd.CommandText = _
            "SELECT [INDEX], questions from insc"
        cmd.Connection = GarvadexObj.CnGarvadex
        GarvadexObj.CnGarvadex.Open()
        dr = cmd.ExecuteReader
        While dr.Read()
            Dim q As sQuestion
            q.Index = dr(0)
            q.Questions = dr(1)
            arr.Add(q)
        End While
        GarvadexObj.CnGarvadex.Close()

        For Each q As sQuestion In arr
            ' At least four fields are expected. The first four are parsed with CInt into nanswer,
            ' and fields 5 to 7, if present, are stored as text in canswer. For example
            ' "2;4;1;3;abc" writes four numeric answers and one text answer. Fewer than four
            ' fields, or a non-numeric value among the first four, throws and stops the conversion
            ' at that row.
            Dim res() As String = q.Questions.Split(";")
            Dim a1 As New CAnswer
            a1.nanswer = CInt(res(0))
            a1.ninscid = q.Index
            Dim a2 As New CAnswer
            a2.nanswer = CInt(res(1))
            a2.ninscid = q.Index
            Dim a3 As New CAnswer
            a3.nanswer = CInt(res(2))
            a3.ninscid = q.Index
            Dim a4 As New CAnswer
            a4.nanswer = CInt(res(3))
            a4.ninscid = q.Index
            CAnswer.WriteAnswer(a1)
            CAnswer.WriteAnswer(a2)
            CAnswer.WriteAnswer(a3)
            CAnswer.WriteAnswer(a4)
            If res.Length >= 5 Then
                Dim a As New CAnswer
                a.canswer = res(4)
                a.ninscid = q.Index
                CAnswer.WriteAnswer(a)
            End If
            If res.Length >= 6 Then
                Dim a As New CAnswer
                a.canswer = res(5)
                a.ninscid = q.Index
                CAnswer.WriteAnswer(a)
            End If
            If res.Length >= 7 Then
                Dim a As New CAnswer
                a.canswer = res(6)
                a.ninscid = q.Index
                CAnswer.WriteAnswer(a)
            End If

            ' update
            cmd = New SqlCommand( _
                "UPDATE INSC SET questions = @Questions WHERE [index] = @Index")
            cmd.Parameters.AddWithValue("@questions", DBNull.Value)
            cmd.Parameters.AddWithValue("@Index", q.Index)
            cmd.Connection = GarvadexObj.CnGarvadex
            GarvadexObj.CnGarvadex.Open()
            cmd.ExecuteNonQuery()
            GarvadexObj.CnGarvadex.Close()
        Next
    End Sub
    ''' <summary>
    ''' Numbers qtAnswer rows in read order with nquestionid cycling 1 to 7: the first seven rows
    ''' get 1 to 7, and the eighth starts again at 1. There is no ORDER BY, so the cycle follows the
    ''' order the server returns.
    ''' </summary>
    Public Sub Convert3()
        Dim cmd As SqlCommand
        Dim dr As SqlDataReader
        Dim arr As New ArrayList

        ' les réponses ... laisser la classe répondre
        Dim GarvadexObj As New CBaseClass
        cmd = New SqlCommand
        cmd.CommandText = _
            "SELECT nanswerno from qtAnswer"
        cmd.Connection = GarvadexObj.CnGarvadex
        GarvadexObj.CnGarvadex.Open()
        dr = cmd.ExecuteReader
        While dr.Read()
            arr.Add(CInt(dr(0)))
        End While
        ' Only the reader is closed; the connection stays open for the update loop below.
        dr.Close()

        cmd.CommandText = _
            "UPDATE qtAnswer SET nquestionid = @nquestionid WHERE nanswerno = @nanswerno"
        ' Placeholder values; each iteration overwrites both by position, index 0 for nquestionid
        ' and index 1 for nanswerno.
        cmd.Parameters.AddWithValue("@nquestionid", "")
        cmd.Parameters.AddWithValue("@nanswerno", 0)

        Dim newtoken As Integer = 1
        For Each id As Integer In arr
            cmd.Parameters(0).Value = newtoken
            cmd.Parameters(1).Value = id
            cmd.ExecuteNonQuery()
            newtoken += 1
            If newtoken = 8 Then
                newtoken = 1
            End If
        Next

        GarvadexObj.CnGarvadex.Close()
    End Sub
    ''' <summary>
    ''' A run of rows with nanswer &gt; 0 that begins after non-positive rows restarts numbering at
    ''' 1; otherwise numbering continues. Rows with nanswer 5,3,0,0,2 get 1,2,3,4,1. n counts the
    ''' current positive run and c the current non-positive run, and each resets the other when its
    ''' own run starts. A non-positive first row gets 0, because newtoken starts there.
    ''' </summary>
    Public Sub Convert()
        Dim cmd As SqlCommand
        Dim dr As SqlDataReader
        Dim arr As New ArrayList

        ' les réponses ... laisser la classe répondre
        Dim GarvadexObj As New CBaseClass
        cmd = New SqlCommand
        cmd.CommandText = _
            "SELECT nanswerno, nanswer from qtAnswer"
        cmd.Connection = GarvadexObj.CnGarvadex
        GarvadexObj.CnGarvadex.Open()
        dr = cmd.ExecuteReader
        While dr.Read()
            Dim q As sQuestion2
            q.nanswerno = dr(0)
            q.nanswer = dr(1)
            arr.Add(q)
        End While
        dr.Close()

        cmd.CommandText = _
            "UPDATE qtAnswer SET nquestionid = @nquestionid WHERE nanswerno = @nanswerno"
        cmd.Parameters.AddWithValue("@nquestionid", "")
        cmd.Parameters.AddWithValue("@nanswerno", 0)

        Dim newtoken As Integer = 0
        Dim c As Integer = 0
        Dim n As Integer = 0
        For Each a As sQuestion2 In arr
            If a.nanswer > 0 Then
                If n = 0 Then
                    c = 0
                    newtoken = 1
                End If
                cmd.Parameters(0).Value = newtoken
                cmd.Parameters(1).Value = a.nanswerno
                n += 1
            Else
                If c = 0 Then
                    n = 0
                End If
                cmd.Parameters(0).Value = newtoken
                cmd.Parameters(1).Value = a.nanswerno
                c += 1
            End If
            cmd.ExecuteNonQuery()
            newtoken += 1
        Next

        GarvadexObj.CnGarvadex.Close()
    End Sub
    Public Structure sQuestion
        Dim Index As Integer
        Dim Questions As String
    End Structure
    Public Structure sQuestion2
        Dim nanswerno As Integer
        Dim nanswer As Integer
    End Structure


End Class
