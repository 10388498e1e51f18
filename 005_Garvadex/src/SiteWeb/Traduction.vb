Namespace SiteWeb
''' <summary>
''' The site's texts in the session's language; French is the only one so far.
''' </summary>
Public Class Traduction
    Public Shared Function Traduction_IDX_LastScreen(ByVal sLanguage As String) As String
        Return "Dernier screen"
    End Function

    Public Shared Function Traduction_Screen_Title(ByVal sLanguage As String) As String
        Return "Screen : "
    End Function
End Class
End Namespace
