Namespace SiteWeb
''' <summary>
''' Texts that hold a number, singular or plural by that number.
''' </summary>
Public Class CNumericLS
    Public Shared Function GetNumeric_UnseenScreen(ByVal iCount As Integer) As String
        If iCount > 1 Then Return iCount & " screens en attente d'acceptation"
        Return iCount & " screen en attente d'acceptation"
    End Function
End Class
End Namespace
