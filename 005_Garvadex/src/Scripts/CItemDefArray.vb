Namespace Scripts
	Public Class CItemDefArray
		Inherits ArrayList
		''' <summary>
		''' Returns an item from the list with the specified BaseID
		''' </summary>
		Public Function GetItemWithBaseID(ByVal baseid As String) As CItemDef
			' The argument is lowercased before comparing, so stored BaseIDs must be lowercase to
			' match.
			baseid = baseid.ToLower
			For Each itm As CItemDef In Me
				If itm.BaseID = baseid Then Return itm
			Next
			Return Nothing
		End Function

		''' <summary>
		''' Returns the corresponding def from the specified item
		''' </summary>
		Public Function GetItem(ByVal defname As String) As CItemDef
			defname = defname.ToLower
			For Each itm As CItemDef In Me
				' Returns the first item whose BaseID, Defname or Defname2 equals the lowercased
				' name, or Nothing if none does.
				Select Case defname
					Case itm.BaseID, itm.Defname, itm.Defname2
						Return itm
				End Select
			Next
			Return Nothing
		End Function

		''' <summary>
		''' An entry that is not a CItemDef throws InvalidCastException on read.
		''' </summary>
		Default Public Shadows Property Item(ByVal index As Integer) As CItemDef
			Get
				Return CType(MyBase.Item(index), CItemDef)
			End Get
			Set(ByVal Value As CItemDef)
				MyBase.Item(index) = Value
			End Set
		End Property
	End Class

End Namespace
