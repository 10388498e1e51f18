Namespace SiteWeb
''' <summary>
''' A plain name and value pair with public fields and no behaviour.
''' </summary>
Public Class CTag
    Public Name As String
    Public Value As String
End Class
End Namespace
