Namespace Scripts
	Public Class CSkillList
		Public Skills() As CSkill = New CSkill() {}
		''' <summary>
		''' Returns the corresponding skill from the specified defname.
		''' </summary>
		''' <param name="dDefname">Skill ID from client. (ie. 0x0100)</param>
		''' <returns>Skill</returns>
		Public Function GetSkill(ByVal dDefName As String) As CSkill
			' A numeric argument is compared with each BaseID converted to Integer, so every
			' BaseID must then be numeric. Other arguments match Key, ignoring case.
			If IsNumeric(dDefName) Then
				Dim num As Integer = CType(dDefName, Integer)
				For Each st As CSkill In Skills
					If CType(st.BaseID, Integer) = num Then Return st
				Next
			Else
				For Each sk As CSkill In Skills
					If sk.Key.ToLower = dDefName.ToLower Then Return sk
				Next
			End If
			Return Nothing
		End Function

		Public Sub Add(ByVal Skill As CSkill)
			' The array starts empty (UBound -1) and grows by one slot per Add.
			ReDim Preserve Skills(UBound(Skills) + 1)
			Skills(UBound(Skills)) = Skill
		End Sub
	End Class
End Namespace
