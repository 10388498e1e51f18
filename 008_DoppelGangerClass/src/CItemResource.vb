''' <summary>
''' A resource entry that refers either to a resolved item definition or to a type ID starting with
''' "t_", in any letter case. GetName returns the item's name when Item is set. Otherwise it returns
''' a fixed French label for five known type IDs. In every other case it logs an error naming the
''' ObjectID and returns an empty string.
''' </summary>
Public Class CItemResource
    Public Number As Integer
    Public ObjectID As String
    Public Item As CItemDef

    Public ReadOnly Property IsType() As Boolean
        Get
            If ObjectID.ToLower.IndexOf("t_") = 0 Then Return True

            Return False
        End Get
    End Property

    Public ReadOnly Property GetName() As String
        Get
            If Item Is Nothing = False Then
                Return Item.Name
            Else
                If IsType Then
                    Select Case ObjectID.ToUpper.Trim
                        Case "T_LOG" : Return "bois (classe)"
                        Case "T_FOOD" : Return "nourritures (classe)"
                        Case "T_FRUIT" : Return "fruits (classe)"
                        Case "T_GEM" : Return "joyaux (classe)"
                        Case "T_REAGENT" : Return "réactifs (classe)"
                    End Select
                End If
            End If
            CLog.Log(Nothing, 0, "ERREUR -> " & ObjectID)
            Return ""
        End Get
    End Property
End Class
