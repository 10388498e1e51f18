Public Class CRandObject
    Public Structure T_Rand
        Dim Name As String
        Dim Chance As Integer
    End Structure
    Public Rands() As T_Rand

    Public Sub New(ByVal line As String)
        ' Matching is done on the trimmed, lowercased line. Only text from the first "{" onward is
        ' kept.
        line = line.Trim.ToLower
        Dim FirstDelim As Integer = line.IndexOf("{")
        Dim SecondDelim As Integer = line.LastIndexOf("}")
        line = line.Substring(FirstDelim, SecondDelim).Trim

        Dim c As Char
        For Each c In line.ToCharArray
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
