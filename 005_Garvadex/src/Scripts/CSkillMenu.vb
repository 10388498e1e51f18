' Treats every script property as the menu name, ignoring the key, and only while no Events are
' registered; a null value becomes empty.
Namespace Scripts
	Public Class CSkillMenu
		Inherits CObjBase

		Public Overrides Function GetProperty(ByVal PropertyName As String, ByVal line As Integer) As String
			Return ""
		End Function

		Public Overrides Sub SetProperty(ByVal Name As String, ByVal Value As String, ByVal line As Integer)
			If Value Is Nothing Then Value = ""
			If Events.Count = 0 Then
				Me.Name = Value
			End If
		End Sub
	End Class
End Namespace
