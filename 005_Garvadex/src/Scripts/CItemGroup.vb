' Sorts item defs into a two-level tree of categories and subsections, matched by upper-cased
' name, and writes each item's position back into its CategoryID and SubsectionID.
Namespace Scripts
	Public Class CItemGroup
		Public Categories As New ArrayList

		Public Shared Sub RebuildCategories(ByVal cat As CItemGroup, ByVal itemlist As List(Of CItemDef))
			' Clearing first means every index is reassigned from scratch, in itemlist order.
			cat.Categories.Clear()
			For Each it As CItemDef In itemlist
				cat.Add(it)
			Next
		End Sub

		Public Sub Add(ByVal itm As CItemDef)
			' Items without a category are marked -1 and placed in no category or subsection.
			If itm.Category Is Nothing Then
				itm.CategoryID = -1
				Exit Sub
			End If
			Dim cattofind As String = itm.Category.ToUpper
			Dim bfound As Boolean = False
			Dim i As Integer
			For i = 0 To Categories.Count - 1
				Dim cat As CItemCategory = CType(Categories(i), CItemCategory)
				If cattofind = cat.UpperName Then
					bfound = True
					itm.CategoryID = i
				End If
			Next
			If bfound = False Then
				Dim cat As New CItemCategory(itm.Category)
				Categories.Add(cat)
				itm.CategoryID = Categories.Count - 1
			End If
			Dim cCat As CItemCategory = CType(Categories(itm.CategoryID), CItemCategory)

			Dim subsectiontofind As String = itm.Subsection.ToUpper
			bfound = False
			For i = 0 To cCat.Subsections.Count - 1
				Dim scat As CItemSubsection = cCat.Subsections(i)
				If subsectiontofind = scat.UpperName Then
					bfound = True
					itm.SubsectionID = i
					scat.Items.Add(itm)
				End If
			Next
			If bfound = False Then
				Dim scat As New CItemSubsection(itm.Subsection)
				cCat.Subsections.Add(scat)
				' Example: a first item in "Tools"/"Saws" gets CategoryID 0 and SubsectionID 0; a
				' later "TOOLS"/"Hammers" item reuses category 0 and gets SubsectionID 1.
				itm.SubsectionID = cCat.Subsections.Count - 1
				scat.Items.Add(itm)
			End If
		End Sub

	End Class
End Namespace
