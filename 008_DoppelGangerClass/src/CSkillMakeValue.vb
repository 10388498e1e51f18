''' <summary>
''' Pairs a number with an object id and an optional skill, and turns them into a display name. The
''' skill's title is used when a skill is set; otherwise a few known tool types get fixed French
''' labels.
''' </summary>
Public Class CSkillMakeValue
    Inherits CScriptObj
    Public Number As Integer
    Public ObjectID As String
    Public Skill As CSkill

    Public ReadOnly Property IsType() As Boolean

        Get
            ' True only when the id starts with "t_", in any letter case.
            If ObjectID.ToLower.IndexOf("t_") = 0 Then Return True
            Return False
        End Get

    End Property

    Public ReadOnly Property GetName() As String

        Get
            If Skill Is Nothing = False Then
                Return Skill.Title.Normalize(System.Text.NormalizationForm.FormKC)
            ElseIf IsType Then
                Select Case ObjectID.ToLower.Trim
                    Case "t_tinker_tools" : Return "Outils de bricoleur"
                    Case "t_carpentry" : Return "Outils de charpentier"
                    Case "t_sewing_kit" : Return "Nécéssaire de couture"
                    Case "t_glassblower" : Return "Nécessaire de souffleur de verre"
                End Select
            End If

            ' Reached when no skill is set and the id is not one of the four listed types. The
            ' miss is logged and an empty name is returned.
            CLog.Log(Nothing, 0, "ERREUR in CSkillMakeValue -> " & ObjectID)

            Return ""
        End Get

    End Property
End Class
