' Represents an item template read from script properties, collecting plain, buy and sell entries
' as CItemTemplateItem lists. SetProperty fills the fields one key at a time; GetSellItem reports
' sell entries that cannot be resolved against the world.
Imports Garvadex.Server

Namespace Scripts
	Public Class CItemTemplate
		Inherits CObjBase
		Public Event LogEvent(ByVal message As String)
		Public SellItems As New List(Of CItemTemplateItem)
		Public BuyItems As New List(Of CItemTemplateItem)
		Public Items As New List(Of CItemTemplateItem)

		''' <summary>
		''' For each sell entry whose ItemID is not an item def, prints a diagnostic naming the
		''' template and its script file, including the defname value when the id resolves to one;
		''' ids that resolve only to a template print nothing.
		''' </summary>
		Public Function GetSellItem(ByVal t As CItemTemplate, ByVal w As CWorld) As CItemTemplate()
			For Each it As CItemTemplateItem In t.SellItems
				Dim idef As CItemDef = CItemDef.GetItem(it.ItemID, w)
				If idef Is Nothing Then
					Dim tpl As String = w.Server.GetDefnameValue(it.ItemID)
					If tpl Is Nothing Then
						Dim tr As CItemTemplate = w.Server.GetTemplate(it.ItemID)
						If tr Is Nothing Then
							Console.WriteLine("GetItem(" & it.ItemID.ToString & ")" & " in " & t.GetTopDefname & IIf(t.Name = "", " ", " '" & t.Name & "'") & ", SCP=" & t.ScriptFile.FullPath.Name)
						End If
					Else
						Console.WriteLine("GetItem(" & it.ItemID.ToString & ")" & " DEFNAME='" & tpl & "'" & " in " & t.GetTopDefname & IIf(t.Name = "", " ", " '" & t.Name & "'") & ", SCP=" & t.ScriptFile.FullPath.Name)
					End If
				End If
			Next
			Return Nothing
		End Function

		Public Overrides Function GetProperty(ByVal propertyName As String, ByVal Line As Integer) As String
			Return ""
		End Function

		Public Overrides Sub SetProperty(ByVal propertyName As String, ByVal propertyValue As String, ByVal line As Integer)
			' Values are trimmed and keys are trimmed and lower-cased; baseid and both defnames
			' are also stored lower-cased, so the lower-cased lookups in CItemDefArray match them.
			propertyValue = propertyValue.Trim
			Select Case propertyName.Trim.ToLower
				Case "baseid" : BaseID = propertyValue.ToLower
				Case "defname" : Defname = propertyValue.ToLower
				Case "defname2" : Defname2 = propertyValue.ToLower
				Case "name" : Name = propertyValue
				Case "container" : Exit Sub
				Case "item" : Dim a As New CItemTemplateItem(propertyValue) : Items.Add(a)
				Case "color" : Exit Sub
				Case "buy" : Dim a As New CItemTemplateItem(propertyValue) : BuyItems.Add(a)
				Case "sell" : Dim a As New CItemTemplateItem(propertyValue) : SellItems.Add(a)
				Case "category" : xCategory = propertyValue.Trim
				Case "subsection" : xSubsection = propertyValue.Trim
				Case "description" : xDescription = propertyValue.Trim
				Case Else : CLog.Log(ScriptFile, line, "unknown property '" & propertyName & "' for type " & Me.GetType.ToString)
			End Select
		End Sub
	End Class
End Namespace
