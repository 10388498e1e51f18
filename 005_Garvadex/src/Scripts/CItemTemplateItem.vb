' Parses one comma-separated template entry as "id,amount" or "id,chance,amount"; with any other
' count of parts only the id is set.
Namespace Scripts
	Public Class CItemTemplateItem
		Public ItemID As String
		Public Item As CItemDef
		Public ChanceCode As String
		Public AmountCode As String

		Public Sub New(ByVal Line As String)
			Dim talem As String() = Line.Split(","c)
			If talem.Length >= 1 Then ItemID = talem(0)
			If talem.Length = 2 Then AmountCode = talem(1) : ChanceCode = ""
			If talem.Length = 3 Then ChanceCode = talem(1) : AmountCode = talem(2)
		End Sub
	End Class
End Namespace
