Public Class CRandObject
    Public Structure T_Rand
        Dim Name As String
        Dim Chance As Integer
    End Structure
    Public Rands() As T_Rand

    Public Sub New(ByVal line As String)
        ' Matching is done on the trimmed, lowercased line. Only text from the first "{" to the last
        ' "}" is kept: words in it alternate, a name then its chance, as in "{ i_a 2 i_b 1 }".
        line = line.Trim.ToLower
        Dim FirstDelim As Integer = line.IndexOf("{")
        Dim SecondDelim As Integer = line.LastIndexOf("}")
        line = line.Substring(FirstDelim, SecondDelim - FirstDelim + 1).Trim

        Dim c As Char, word As String = "", n As Integer
        ReDim Rands(-1)
        For Each c In line.ToCharArray
            If c <> "{"c AndAlso c <> "}"c AndAlso Not Char.IsWhiteSpace(c) Then
                word &= c
            ElseIf word <> "" Then
                If n Mod 2 = 0 Then
                    ReDim Preserve Rands(n \ 2)
                    Rands(n \ 2).Name = word
                Else
                    Rands(n \ 2).Chance = CInt(word)
                End If
                n += 1
                word = ""
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rands must be assigned first, because For Each over Nothing throws. An empty array gives 0.
    ''' </summary>
    Public Function GetTotalChance() As Integer
        Dim total As Integer
        Dim I As T_Rand
        For Each I In Rands
            total += I.Chance
        Next
        Return total
    End Function

End Class
