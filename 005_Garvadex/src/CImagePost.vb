Imports System.Data.SqlClient

''' <summary>
''' Holds one row of the ImagePost table. CScreen.GetPostFromScreen builds these from its query and
''' sets image_id from the screen's own ID rather than reading it from the row.
''' </summary>
Public Class CImagePost
    Private ximagepost_id As Integer
    Private ximage_id As Integer
    Private xnickname As String
    ''' <summary>
    ''' Filled from the posted_date column. CScreen.InsertPost does not supply this column, so its
    ''' value comes from the table itself.
    ''' </summary>
    Private xposted_date As Date
    Private xpost_text As String


    Property imagepost_id() As Integer
        Set(ByVal value As Integer)
            ximagepost_id = value

        End Set
        Get
            Return ximagepost_id
        End Get
    End Property

    Property image_id() As Integer
        Set(ByVal value As Integer)
            ximage_id = value
        End Set
        Get
            Return ximage_id
        End Get
    End Property

    Property nickname() As String
        Set(ByVal value As String)
            xnickname = value
        End Set
        Get
            Return xnickname
        End Get
    End Property

    Property posted_date() As Date
        Set(ByVal value As Date)
            xposted_date = value
        End Set
        Get
            Return xposted_date
        End Get
    End Property

    Property post_text() As String
        Set(ByVal value As String)
            xpost_text = value
        End Set
        Get
            Return xpost_text
        End Get
    End Property

    ''' <summary>
    ''' Opens its own connection, deletes at most the one post whose key matches, and closes the
    ''' connection. An unknown postid deletes nothing and raises no error.
    ''' </summary>
    Public Shared Sub DeletePost(ByVal postid As Integer)
        Dim BaseGarvadex As New CBaseClass

        Dim cmdDeletePost As New SqlCommand("DELETE from ImagePost WHERE imagepost_id = @postid", _
                                              BaseGarvadex.CnGarvadex)
        cmdDeletePost.Parameters.AddWithValue("@postid", postid)
        BaseGarvadex.CnGarvadex.Open()
        cmdDeletePost.ExecuteNonQuery()
        BaseGarvadex.CnGarvadex.Close()
    End Sub

End Class
