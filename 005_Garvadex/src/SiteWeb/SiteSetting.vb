Namespace SiteWeb
''' <summary>
''' The site's display settings: screenshot thumbnails' size, screenshots a page holds (4 rows of 4,
''' as CScreen pages them), page links the pager shows.
''' </summary>
Public Class SiteSetting
    Public Const IMAGE_WIDTH As Integer = 160
    Public Const IMAGE_HEIGHT As Integer = 120
    Public Const NB_PAGE As Integer = 16
    Public Const NB_PAGE_DISPLAYED As Integer = 10
End Class
End Namespace
