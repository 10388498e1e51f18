''' <summary>
''' Holds named entries with integer chances; GetTotalChance adds every entry's Chance, so entries
''' of 10 and 30 give 40.
''' </summary>
Public Class CRandObject
    Structure T_Rand
        Dim Name As String
        Dim Chance As Integer
    End Structure

    Public Rands() As T_Rand
    Sub New(ByVal line As String)
        line = line.Trim.ToLower
        Dim i1 As Integer = line.IndexOf("{")
        Dim i2 As Integer = line.LastIndexOf("}")
        ' Keeps the lowered text from the first "{" up to, but not including, the last "}".
        line = line.Substring(i1, i2 - i1).Trim

        Dim c As Char
        For Each c In line.ToCharArray

        Next
    End Sub

    Function GetTotalChance() As Integer
        Dim r As T_Rand
        Dim TotalChance As Integer
        For Each r In Rands
            TotalChance += r.Chance
        Next
        Return TotalChance
    End Function
End Class
