Imports MySql.Data.MySqlClient
Imports System.Web.Security

''' <summary>
''' Maps rows of the forum's topics, users and posts tables to plain objects, and writes account
''' changes back. Each shared method creates a CBaseMysql for the table prefix and a CBaseClass for
''' its CnMySQL connection. It opens that connection, runs its MySqlCommand statements and closes it
''' again before returning. The readers (GetTopics, GetUser, GetPost) copy columns into new objects,
''' and a missing row gives Nothing or an empty array. The writers hash passwords with MD5 and set
''' user levels. AddUser runs several dependent statements in a fixed order on one open connection.
''' </summary>
Public Class CForumTopics
    Inherits CBaseMysql

    ''' <summary>
    ''' Picks the sort direction GetTopics applies to the time of each topic's last post.
    ''' </summary>
    Public Enum Order
        Asc
        Desc
    End Enum

    Private xtopic_id As Integer
    Private xtopic_title As String
    Private xtopic_poster As Integer
    Private xtopic_time As Date
    Private xtopic_replies As Integer
    Private xtopic_views As Integer
    Private xtopic_first_post_id As Integer
    Private xtopic_last_post_id As Integer
    Public Property topic_id() As Integer
        Get
            Return xtopic_id
        End Get
        Set(ByVal value As Integer)
            xtopic_id = value
        End Set
    End Property
    Public Property topic_title() As String
        Get
            Return xtopic_title
        End Get
        Set(ByVal value As String)
            xtopic_title = value
        End Set
    End Property
    Public Property topic_poster() As Integer
        Get
            Return xtopic_poster
        End Get
        Set(ByVal value As Integer)
            xtopic_poster = value
        End Set
    End Property
    Public Property topic_time() As Date
        Get
            Return xtopic_time
        End Get
        Set(ByVal value As Date)
            xtopic_time = value
        End Set
    End Property
    Public Property topic_replies() As Integer
        Get
            Return xtopic_replies
        End Get
        Set(ByVal value As Integer)
            xtopic_replies = value
        End Set
    End Property
    Public Property topic_views() As Integer
        Get
            Return xtopic_views
        End Get
        Set(ByVal value As Integer)
            xtopic_views = value
        End Set
    End Property
    Public Property topic_first_post_id() As Integer
        Get
            Return xtopic_first_post_id
        End Get
        Set(ByVal value As Integer)
            xtopic_first_post_id = value
        End Set
    End Property
    Public Property topic_last_post_id() As Integer
        Get
            Return xtopic_last_post_id
        End Get
        Set(ByVal value As Integer)
            xtopic_last_post_id = value
        End Set
    End Property

    ''' <summary>
    ''' Appends the numeric id to a fixed viewtopic address, so topic 42 yields a link ending in
    ''' "?t=42".
    ''' </summary>
    ReadOnly Property GetLink() As String
        Get
            Return "http://shard.example/forum/viewtopic.php?t=" & xtopic_id
        End Get
    End Property

    ''' <summary>
    ''' Passes -1 as maximum, which the reading loop never matches, so every topic of the forum is
    ''' returned.
    ''' </summary>
    Public Shared Function GetTopics(ByVal forumid As Integer, ByVal ord As Order) As CForumTopics()
        Return GetTopics(forumid, ord, -1)
    End Function
    ''' <summary>
    ''' Joins each topic to its last post so topics can be sorted by that post's time, and returns
    ''' at most maximum of them. A negative maximum means no limit, and a forum with no topics
    ''' returns an empty array rather than Nothing.
    ''' </summary>
    Public Shared Function GetTopics(ByVal forumid As Integer, ByVal ord As Order, ByVal maximum As Integer) As CForumTopics()
        Dim BD As New CBaseClass
        Dim CF As New CBaseMysql
        Dim nmbr As New Integer
        Dim queryString As MySqlCommand
        Dim dataReader As MySqlDataReader
        ' Starts with upper bound -1, a zero-length array, so each row can grow it by exactly one
        ' slot.
        Dim TopicsGet As CForumTopics() = New CForumTopics(-1) {}

        queryString = New MySqlCommand()
        ' Only the ORDER BY direction differs between the two queries; any other ord value leaves
        ' CommandText unset.
        Select Case ord
            Case Order.Asc
                queryString.CommandText = "select t.topic_id, t.topic_title, t.topic_poster, t.topic_time, t.topic_views, t.topic_replies, t.topic_first_post_id, t.topic_last_post_id, p.post_time from " & CF.TABLE_PREFIX & "topics t INNER JOIN " & CF.TABLE_PREFIX & "posts p ON t.topic_last_post_id = p.post_id where t.forum_id = ?forumid order by p.post_time ASC"
            Case Order.Desc
                queryString.CommandText = "select t.topic_id, t.topic_title, t.topic_poster, t.topic_time, t.topic_views, t.topic_replies, t.topic_first_post_id, t.topic_last_post_id, p.post_time from " & CF.TABLE_PREFIX & "topics t INNER JOIN " & CF.TABLE_PREFIX & "posts p ON t.topic_last_post_id = p.post_id where t.forum_id = ?forumid order by p.post_time DESC"
        End Select
        queryString.Parameters.AddWithValue("?forumid", forumid)
        queryString.Connection = BD.CnMySQL
        queryString.Connection.Open()
        dataReader = queryString.ExecuteReader
        ' The numeric columns are read through this UInt32, turned into strings and converted back
        ' to Integer on assignment; a value above Integer.MaxValue throws at that conversion.
        Dim tmp As System.UInt32
        Dim obj As CForumTopics

        While dataReader.Read
            ' The limit is tested before a row is used, so with maximum 2 the third Read exits the
            ' loop, and maximum 0 returns an empty array.
            If maximum >= 0 And nmbr = maximum Then
                Exit While
            End If

            obj = New CForumTopics

            tmp = dataReader(0)
            obj.xtopic_id = tmp.ToString
            obj.xtopic_title = dataReader(1)
            obj.xtopic_poster = dataReader(2)
            ' topic_time is stored as a number in the table and turned into a Date by
            ' CF.IntToDate.
            obj.xtopic_time = CF.IntToDate(dataReader(3))
            tmp = dataReader(4)
            obj.xtopic_views = tmp.ToString
            tmp = dataReader(5)
            obj.xtopic_replies = tmp.ToString
            tmp = dataReader(6)
            obj.xtopic_first_post_id = tmp.ToString
            tmp = dataReader(7)
            obj.xtopic_last_post_id = tmp.ToString
            ' Raises the upper bound to the old length, adding one slot: 3 elements (bound 2)
            ' become 4 (bound 3), and the new last slot takes obj. Each row copies the whole
            ' array.
            ReDim Preserve TopicsGet(TopicsGet.Length)
            TopicsGet(UBound(TopicsGet)) = obj
            nmbr += 1
        End While

        ' The reader is closed before its connection, the order MySqlDataReader needs.
        dataReader.Close()
        queryString.Connection.Close()
        Return TopicsGet
    End Function
End Class
''' <summary>
''' Holds one user's profile fields as filled by GetUser, plus shared methods that check, create and
''' change accounts.
''' </summary>
Public Class CForumUsers
    Inherits CBaseMysql

    Private xuser_id As Integer
    Private xusername As String
    Private xuser_level As Integer
    Private xuser_posts As Integer
    Private xuser_rank As Integer
    Private xuser_avatar As String
    Private xuser_occ As String

    ''' <summary>
    ''' Counts users whose name matches with LIKE, so % and _ in username act as wildcards. Nothing
    ''' is searched as an empty string.
    ''' </summary>
    Public Shared Function UserExist(ByVal username As String) As Boolean
        Dim CF As New CBaseMysql
        Dim BD As New CBaseClass
        Dim queryString As New MySqlCommand("SELECT COUNT(user_id) from " & CF.TABLE_PREFIX & "users WHERE username like ?username", BD.CnMySQL)
        queryString.Parameters.AddWithValue("?username", If(username, ""))
        Dim Resp As Boolean

        BD.CnMySQL.Open()
        ' The COUNT result converts to Boolean: any nonzero count is True, zero is False.
        Resp = queryString.ExecuteScalar
        BD.CnMySQL.Close()
        Return Resp
    End Function
    Public Shared Sub ChangePassword(ByVal user_id As Integer, ByVal newPassword As String)
        ' Stores the MD5 hash in lowercase hex. FormsAuthentication returns uppercase, so ToLower
        ' keeps this matching the hashes AddUser writes.
        newPassword = FormsAuthentication.HashPasswordForStoringInConfigFile(newPassword, "md5").ToLower
        Dim CF As New CBaseMysql
        Dim BD As New CBaseClass
        Dim queryString As MySqlCommand

        ' Only the hash is bound as a parameter. If no user has this id, nothing is updated, and
        ' the affected-row count is not checked.
        queryString = New MySqlCommand("UPDATE " & CF.TABLE_PREFIX & "users SET user_password = ?user_password WHERE user_id = " & user_id, BD.CnMySQL)
        queryString.Parameters.AddWithValue("?user_password", newPassword)
        BD.CnMySQL.Open()
        queryString.ExecuteNonQuery()
        BD.CnMySQL.Close()
    End Sub
    ''' <summary>
    ''' Creates a user with the id after the current maximum, then a single-user personal group,
    ''' then the membership row linking the two. It returns the new id. One connection stays open
    ''' from the first query to the end, and each later statement depends on values read earlier.
    ''' </summary>
    Public Shared Function AddUser(ByVal username As String, ByVal password As String, ByVal email As String, ByVal website As String, ByVal occupation As String) As Integer
        Dim CF As New CBaseMysql
        Dim BD As New CBaseClass
        Dim queryString As MySqlCommand
        Dim getindexgroup As MySqlCommand

        getindexgroup = New MySqlCommand("SELECT MAX(user_id) from " & CF.TABLE_PREFIX & "users", BD.CnMySQL)
        BD.CnMySQL.Open()
        ' The new id is the highest existing user_id plus one, so a maximum of 57 gives 58.
        Dim nuser_id As Integer = getindexgroup.ExecuteScalar
        nuser_id += 1

        ' The \' to '' replacement happens before hashing, so the stored hash is of the altered
        ' text.
        password = FormsAuthentication.HashPasswordForStoringInConfigFile(password.Replace("\'", "''"), "md5").ToLower

        queryString = New MySqlCommand
        queryString.Connection = BD.CnMySQL

        ' Every other column gets a fixed default: user_level 0, user_style 1, timezone -5.00,
        ' French language. The registration date comes from CF.DateToInt(Date.Now). The doubled
        ' quotes in the VB string put "" into the SQL, which MySQL reads as an empty string unless
        ' ANSI_QUOTES mode is on.
        queryString.CommandText = "INSERT INTO " & CF.TABLE_PREFIX & "users (user_id, username, user_regdate, user_password, user_email, user_icq, user_website, user_occ, user_from, user_interests, user_sig, user_sig_bbcode_uid, user_avatar, user_avatar_type, user_viewemail, user_aim, user_yim, user_msnm, user_attachsig, user_allowsmile, user_allowhtml, user_allowbbcode, user_allow_viewonline, user_notify, user_notify_pm, user_popup_pm, user_timezone, user_dateformat, user_lang, user_style, user_level, user_allow_pm, user_active, user_actkey) VALUES (" & nuser_id & ", ?username, " & CF.DateToInt(Date.Now) & ", ?password, ?email, """", ?website, ?occupation, """", """", """", """", """", 0, 0, """", """", """", 0, 1, 1, 1, 1, 0, 1, 1, -5.00, 'd M Y h:i a', 'french', 1, 0, 1,1, """")"
        queryString.Parameters.AddWithValue("?username", username)
        queryString.Parameters.AddWithValue("?password", password)
        ' Missing email, website and occupation are stored as empty strings.
        queryString.Parameters.AddWithValue("?email", If(email, ""))
        queryString.Parameters.AddWithValue("?website", If(website, ""))
        queryString.Parameters.AddWithValue("?occupation", If(occupation, ""))
        queryString.ExecuteNonQuery()

        ' Reuses the same command and open connection. The parameters added earlier stay attached,
        ' but this statement does not reference them.
        queryString.CommandText = "INSERT INTO " & CF.TABLE_PREFIX & "groups (group_name, group_description, group_single_user, group_moderator) VALUES ('', 'Personal User', 1, 0)"
        queryString.ExecuteNonQuery()

        ' Takes the highest group_id as the group just inserted, which holds as long as group ids
        ' only grow.
        queryString.CommandText = "SELECT MAX(group_id) from " & CF.TABLE_PREFIX & "groups"
        Dim ngroupid As Integer = queryString.ExecuteScalar
        ' Links the new user to that personal group, with user_pending 0 so the membership is
        ' active.
        queryString.CommandText = "INSERT INTO " & CF.TABLE_PREFIX & "user_group (user_id, group_id, user_pending) VALUES (" & nuser_id & ", " & ngroupid & ", 0)"
        queryString.ExecuteNonQuery()

        BD.CnMySQL.Close()
        Return nuser_id
    End Function
    ''' <summary>
    ''' Returns Nothing when no row has this id. If several rows matched, the object built from the
    ''' last one would be returned.
    ''' </summary>
    Public Shared Function GetUser(ByVal userid As Integer) As CForumUsers
        Dim CF As New CBaseMysql
        Dim BD As New CBaseClass
        Dim queryString As MySqlCommand
        Dim dataReader As MySqlDataReader
        Dim User As CForumUsers = Nothing

        queryString = New MySqlCommand("select username, user_level, user_posts, user_rank, user_avatar, user_occ from " & CF.TABLE_PREFIX & "users where user_id = " & userid, BD.CnMySQL)

        queryString.Connection.Open()
        dataReader = queryString.ExecuteReader
        While dataReader.Read
            User = New CForumUsers
            User.user_id = userid
            User.username = dataReader(0)
            ' user_level arrives as a signed byte and user_posts as UInt32. Both pass through
            ' their string form to reach the Integer properties.
            Dim tmp As System.SByte = dataReader(1)

            User.user_level = tmp.ToString
            Dim tmp2 As System.UInt32 = dataReader(2)
            User.user_posts = tmp2.ToString
            User.user_rank = dataReader(3)
            User.user_avatar = dataReader(4)
            User.user_occ = dataReader(5)
        End While

        dataReader.Close()
        queryString.Connection.Close()
        Return User
    End Function

    ''' <summary>
    ''' Sets user_level to 1, while AddUser creates accounts at level 0. An id that matches no row
    ''' changes nothing.
    ''' </summary>
    Public Shared Sub SetUserAdmin(ByVal userid As Integer)
        Dim CF As New CBaseMysql
        Dim BD As New CBaseClass
        Dim queryString As New MySqlCommand
        queryString.CommandText = "UPDATE " & CF.TABLE_PREFIX & "users SET user_level = 1 WHERE user_id = " & userid
        queryString.Connection = BD.CnMySQL()
        queryString.Connection.Open()
        queryString.ExecuteNonQuery()
        queryString.Connection.Close()
    End Sub

    Public Property user_id() As Integer
        Get
            Return xuser_id
        End Get
        Set(ByVal value As Integer)
            xuser_id = value
        End Set
    End Property
    Public Property username() As String
        Get
            Return xusername
        End Get
        Set(ByVal value As String)
            xusername = value
        End Set
    End Property
    Public Property user_level() As Integer
        Get
            Return xuser_level
        End Get
        Set(ByVal value As Integer)
            xuser_level = value
        End Set
    End Property
    Public Property user_posts() As Integer
        Get
            Return xuser_posts
        End Get
        Set(ByVal value As Integer)
            xuser_posts = value
        End Set
    End Property
    Public Property user_rank() As Integer
        Get
            Return xuser_rank
        End Get
        Set(ByVal value As Integer)
            xuser_rank = value
        End Set
    End Property
    Public Property user_avatar() As String
        Get
            Return xuser_avatar
        End Get
        Set(ByVal value As String)
            xuser_avatar = value
        End Set
    End Property
    Public Property user_occ() As String
        Get
            Return xuser_occ
        End Get
        Set(ByVal value As String)
            xuser_occ = value
        End Set
    End Property
End Class
''' <summary>
''' Holds one post's metadata row as read by GetPost; the post text is not loaded here.
''' </summary>
Public Class CForumPosts
    Inherits CBaseMysql

    Private xpost_id As Integer
    Private xtopic_id As Integer
    Private xforum_id As Integer
    Private xposter_id As Integer
    Private xpost_time As Date
    Private xposter_ip As String
    Private xpost_username As String
    Private xpost_edit_time As Date

    ''' <summary>
    ''' Returns Nothing when no post has this id. post_id is taken from the argument rather than
    ''' from column 0.
    ''' </summary>
    Public Shared Function GetPost(ByVal postid As Integer) As CForumPosts
        Dim CF As New CBaseMysql
        Dim BD As New CBaseClass
        Dim queryString As MySqlCommand
        Dim dataReader As MySqlDataReader
        Dim Post As CForumPosts = Nothing

        queryString = New MySqlCommand
        queryString.CommandText = "select post_id, topic_id, forum_id, poster_id, post_time, poster_ip, post_username, post_edit_time from " & CF.TABLE_PREFIX & "posts WHERE post_id = " & postid

        queryString.Connection = BD.CnMySQL
        queryString.Connection.Open()
        dataReader = queryString.ExecuteReader
        While dataReader.Read
            Post = New CForumPosts
            Post.post_id = postid
            ' The columns have different widths: topic_id goes through CF.UInt32ToInt, and
            ' forum_id goes through UInt16 and its string form.
            Post.topic_id = CF.UInt32ToInt(dataReader(1))
            Dim tmp As System.UInt16 = dataReader(2)
            Post.forum_id = tmp.ToString
            Post.poster_id = dataReader(3)
            Post.post_time = CF.IntToDate(dataReader(4))
            Post.poster_ip = dataReader(5)
            Post.post_username = dataReader(6)
            ' A NULL post_edit_time becomes Date.MinValue, so callers can test for that value to
            ' find posts that were never edited.
            If dataReader(7) Is System.DBNull.Value Then
                Post.post_edit_time = Date.MinValue
            Else
                Post.post_edit_time = CF.IntToDate(dataReader(7))
            End If
        End While

        dataReader.Close()
        queryString.Connection.Close()
        Return Post
    End Function

    Public Property post_id() As Integer
        Get
            Return xpost_id
        End Get
        Set(ByVal value As Integer)
            xpost_id = value
        End Set
    End Property
    Public Property topic_id() As Integer
        Get
            Return xtopic_id
        End Get
        Set(ByVal value As Integer)
            xtopic_id = value
        End Set
    End Property
    Public Property forum_id() As Integer
        Get
            Return xforum_id
        End Get
        Set(ByVal value As Integer)
            xforum_id = value
        End Set
    End Property
    Public Property poster_id() As Integer
        Get
            Return xposter_id
        End Get
        Set(ByVal value As Integer)
            xposter_id = value
        End Set
    End Property
    Public Property post_time() As Date
        Get
            Return xpost_time
        End Get
        Set(ByVal value As Date)
            xpost_time = value
        End Set
    End Property
    Public Property poster_ip() As String
        Get
            Return xposter_ip
        End Get
        Set(ByVal value As String)
            xposter_ip = value
        End Set
    End Property
    Public Property post_username() As String
        Get
            Return xpost_username
        End Get
        Set(ByVal value As String)
            xpost_username = value
        End Set
    End Property
    Public Property post_edit_time() As Date
        Get
            Return xpost_edit_time
        End Get
        Set(ByVal value As Date)
            xpost_edit_time = value
        End Set
    End Property
End Class
Public Class CForumPostsText
End Class
