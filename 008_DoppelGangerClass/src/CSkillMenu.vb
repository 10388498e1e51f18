''' <summary>
''' Skill menu entry whose SetProperty ignores the key and uses the value as the menu name.
''' </summary>
Public Class CSkillMenu
    Inherits CObjBase

    Public Overrides Function GetProperty(ByVal PropertyName As String, ByVal line As Integer) As String
        Return ""
    End Function

    Public Overrides Sub SetProperty(ByVal Name As String, ByVal Value As String, ByVal line As Integer)

        If Value Is Nothing Then
            Value = ""
        End If

        ' Once Events holds any entry, later lines no longer change the name.
        If Events.Count = 0 Then
            Me.Name = Value
        End If

    End Sub

End Class
