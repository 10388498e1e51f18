''' <summary>
''' Keeps the world's skills in a growing array and finds one either by numeric base id or by
''' case-insensitive key, returning Nothing on no match.
''' </summary>
Public Class CSkillList

    Public Skills() As CSkill = {}

    Public Function GetSkill(ByVal dDefName As String) As CSkill

        If IsNumeric(dDefName) Then
            Dim baseID As Integer = CInt(dDefName)
            Dim So As CSkill

            For Each So In Skills
                If CInt(So.BaseID) = baseID Then Return So
            Next
        Else
            Dim So As CSkill
            For Each So In Skills
                If So.Key.ToLower = dDefName.ToLower Then Return So
            Next
        End If

        Return Nothing

    End Function

    Public Sub Add(ByVal Skill As CSkill)

        ' Each Add copies the array into a new one that is one slot longer, so references taken
        ' earlier still point to the old array.
        ReDim Preserve Skills(Skills.Length)
        Skills(UBound(Skills)) = Skill

    End Sub

End Class
