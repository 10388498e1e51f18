' Pairs an amount with an object id that names either a resolved item def or a type id starting
' with "t_", and builds a display name for it.
Namespace Scripts
	Public Class CItemResource
		Public Number As Integer
		Public ObjectID As String
		Public Item As CItemDef

		Public ReadOnly Property IsType() As Boolean
			Get
				If ObjectID.ToLower.IndexOf("t_") = 0 Then
					Return True
				End If
				Return False
			End Get
		End Property

		Public ReadOnly Property GetName() As String
			Get
				If Item IsNot Nothing Then
					Return Item.Name
				ElseIf IsType Then
					Select Case ObjectID.ToUpper.Trim
						Case "T_LOG" : Return "bois (classe)"
						Case "T_FOOD" : Return "nourritures (classe)"
						Case "T_FRUIT" : Return "fruits (classe)"
						Case "T_GEM" : Return "joyaux (classe)"
						Case "T_REAGENT" : Return "réactifs (classe)"
					End Select
				End If
				' Reached for unresolved ids and unlisted types; it logs the id and returns an
				' empty name.
				CLog.Log(Nothing, 0, "ERREUR -> " & ObjectID)
				Return ""
			End Get
		End Property
	End Class
End Namespace
