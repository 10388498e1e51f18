''' <summary>
''' Sorts item definitions into a two-level tree. Categories holds CItemCategory objects, and each
''' of these holds CItemSubsection lists; names are matched case-insensitively through their
''' upper-cased forms. Add sets the item's CategoryID and SubsectionID to the list indexes where it
''' was placed, and creates the category or subsection when no name matches. An item with no
''' category gets CategoryID -1 and is placed nowhere. RebuildCategories clears the categories and
''' re-adds every item in list order, so all indexes are reassigned from scratch.
''' </summary>
Public Class CItemGroup
    Public Categories As New ArrayList

    Public Shared Sub RebuildCategories(ByVal cat As CItemGroup, ByVal itemlist As ArrayList)
        cat.Categories.Clear()

        For Each itm As CItemDef In itemlist
            cat.Add(itm)
        Next
    End Sub


    Public Sub Add(ByVal itm As CItemDef)
        If itm.Category Is Nothing Then
            itm.CategoryID = -1
        Else
            Dim Category As String = itm.Category.ToUpper

            Dim existed As Boolean = False
            For i As Integer = 0 To Categories.Count - 1
                Dim c As CItemCategory = CType(Categories(i), CItemCategory)
                If Category = c.UpperName Then
                    existed = True
                    itm.CategoryID = i
                End If
            Next
            If existed = False Then
                Dim newcat As New CItemCategory(itm.Category)
                Categories.Add(newcat)
                itm.CategoryID = Categories.Count - 1
            End If

            Dim xcat As CItemCategory = CType(Categories(itm.CategoryID), CItemCategory)
            Dim Subsection As String = itm.Subsection.ToUpper

            existed = False
            For i As Integer = 0 To xcat.Subsections.Count - 1
                Dim s As CItemSubsection = CType(xcat.Subsections(i), CItemSubsection)
                If Subsection = s.UpperName Then
                    existed = True
                    itm.SubsectionID = i
                    s.Items.Add(itm)
                End If
            Next
            If existed = False Then
                Dim newsub As New CItemSubsection(itm.Subsection)
                xcat.Subsections.Add(newsub)
                itm.SubsectionID = xcat.Subsections.Count - 1
                newsub.Items.Add(itm)
            End If
        End If
    End Sub

End Class
