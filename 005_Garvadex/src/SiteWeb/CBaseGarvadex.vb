Imports System.Web

Namespace SiteWeb
''' <summary>
''' The site's request-wide values. AdminClicked: the Admin link (CIMGScreen.aspx?admin=1) was
''' followed.
''' </summary>
Public Class CBaseGarvadex
    Public Shared ReadOnly Property AdminClicked() As Boolean
        Get
            Return HttpContext.Current.Request.QueryString("admin") = "1"
        End Get
    End Property
End Class
End Namespace
