Imports System.Data.SqlClient

''' <summary>
''' Maps one row of the images table. The shared methods each create a CBaseClass, open CnGarvadex,
''' run their SQL and close it. The one exception is the GetImage overload that takes a connection,
''' which relies on the caller to open and close it.
''' </summary>
Public Class CScreen
    Private xID As Integer
    Private xDesc As String
    Private xAccept As Boolean
    Private xDatePosted As DateTime
    Private xPoster As String
    ''' <summary>
    ''' Mirrors the total_post column, which InsertPost raises by one for each comment added to the
    ''' image.
    ''' </summary>
    Private xTotal_Post As Integer
    ''' <summary>
    ''' Images per page. GetPageCount divides by it, and GetImages turns a page number into a
    ''' starting index with it.
    ''' </summary>
    Private Const MAXSCREENBYPAGE As Integer = 16


    Enum ScreenChoose
        All = 0
        Accepted = 1
        NotAccepted = 2
    End Enum

    Property ID() As Integer
        Get
            Return xID
        End Get
        Set(ByVal Value As Integer)
            xID = Value
        End Set
    End Property
    Property Desc() As String
        Get
            Return xDesc
        End Get
        Set(ByVal Value As String)
            xDesc = Value
        End Set
    End Property
    Property Accept() As Boolean
        Get
            Return xAccept
        End Get
        Set(ByVal Value As Boolean)
            xAccept = Value
        End Set
    End Property
    Property DatePosted() As DateTime
        Get
            Return xDatePosted
        End Get
        Set(ByVal Value As DateTime)
            xDatePosted = Value
        End Set
    End Property
    Property Poster() As String
        Get
            Return xPoster
        End Get
        Set(ByVal Value As String)
            xPoster = Value
        End Set
    End Property
    Property Total_Post() As Integer
        Get
            Return xTotal_Post
        End Get
        Set(ByVal Value As Integer)
            xTotal_Post = Value
        End Set
    End Property

    ''' <summary>
    ''' Retourne le nombre d'image encore en attente d'acceptation
    ''' </summary>
    Public Shared Function GetNotAcceptedImagesCount() As Integer
        Dim BaseGarvadex As New CBaseClass()

        ' COUNT(ID) gives 0 rather than DBNull when no image is pending, so the scalar always
        ' converts to an Integer.
        Dim CmdGetLastID As New SqlCommand("SELECT COUNT(ID) from Images WHERE accept = 0", _
                                            BaseGarvadex.CnGarvadex)
        BaseGarvadex.CnGarvadex.Open()
        GetNotAcceptedImagesCount = CmdGetLastID.ExecuteScalar()
        BaseGarvadex.CnGarvadex.Close()
    End Function

    ''' <summary>
    ''' Counts only accepted images, so the page total matches what GetImages(False, page) can show,
    ''' not the larger admin list.
    ''' </summary>
    Public Shared Function GetPageCount() As Integer
        Dim BaseGarvadex As New CBaseClass()
        Dim ImageCount As Integer

        Dim cmdGetImagePage As New SqlCommand("SELECT COUNT(*) FROM IMAGES WHERE ACCEPT = 1")

        cmdGetImagePage.Connection = BaseGarvadex.CnGarvadex
        BaseGarvadex.CnGarvadex.Open()
        ImageCount = cmdGetImagePage.ExecuteScalar()
        BaseGarvadex.CnGarvadex.Close()

        ' If we have 16 or less image, we know that our table contains only one screen.
        ' else, we will keep only the whole part of the division (ex : 21/16 = 1) and add 1 to it.
        ImageCount = ((ImageCount - 1) \ MAXSCREENBYPAGE) + 1
        Return ImageCount
    End Function

    ''' <summary>
    ''' Renvoie la liste des images pour une page donnée.
    ''' </summary>
    ''' <param name="page">Numéro de la page</param>
    Public Shared Function GetImages(ByVal isadmin As Boolean, ByVal page As Integer) As CScreen()
        ' Page is 1-based. GetIDs returns IDs highest first, so page 1 holds the 16 newest images
        ' the caller may see, with isadmin adding unaccepted ones.
        Dim ArImages As ArrayList = GetIDs(isadmin)
        Dim Images As CScreen()
        Dim iLowerBound As Integer

        ' Page 1 starts at index 0, page 2 at 16 and page 3 at 32. The page must be at least 1:
        ' page 0 yields negative indices that pass the Count test below and make the ArrayList
        ' throw.
        iLowerBound = MAXSCREENBYPAGE * page - MAXSCREENBYPAGE

        Dim ArAdd As New ArrayList
        ' The span from iLowerBound to iLowerBound + 15 must stay equal to MAXSCREENBYPAGE.
        ' Indices past the end are dropped, so with 40 IDs page 3 covers 32 to 47 and keeps only
        ' 32 to 39, and a page beyond the end returns an empty array.
        For i As Integer = iLowerBound To iLowerBound + 15
            If i < ArImages.Count Then
                ArAdd.Add(CInt(ArImages(i)))
            End If
        Next

        ' Starts from an empty array so UBound is -1, and the first ReDim Preserve produces
        ' exactly one slot.
        ReDim Images(-1)

        Dim BaseGarvadex As New CBaseClass
        ' One connection is opened for the whole page and lent to every GetImage call, instead of
        ' one connection per image.
        BaseGarvadex.CnGarvadex.Open()

        For Each idimg As Integer In ArAdd
            ' If an ID has lost its row since GetIDs ran, GetImage returns Nothing, and that
            ' Nothing is still appended to the result.
            Dim Screen As CScreen = GetImage(idimg, BaseGarvadex.CnGarvadex)
            ReDim Preserve Images(UBound(Images) + 1)
            Images(UBound(Images)) = Screen
        Next

        BaseGarvadex.CnGarvadex.Close()
        Return Images
    End Function

    ''' <summary>
    ''' Returns up to three distinct accepted images chosen at random, in the order they were drawn.
    ''' </summary>
    Public Shared Function GetRandImages(ByVal Nombre As Integer) As CScreen()
        Dim ArScreens As ArrayList = GetIDs(False)
        Dim RScreen As CScreen()
        ' ArRand starts as three zeros, which are not distinct, so the While test below forces at
        ' least one draw.
        Dim ArRand(2) As Integer

        Dim cRand As New Random
        ' With fewer than three accepted images, all of them are returned.
        If ArScreens.Count < 3 Then ArRand = ArScreens.ToArray(GetType(Integer))
        ' Redraws all three until they are pairwise different. GetIDs lists each ID once, so this
        ' means three different list positions. With exactly 3 images a pass succeeds with chance
        ' 6/27, so several passes are normal. When fewer than three IDs were copied in above, the
        ' length is not 3 and the loop is skipped, so zero images give an empty result.
        While ArRand.Length = 3 AndAlso Not ((ArRand(0) <> ArRand(1)) And (ArRand(0) <> ArRand(2)) And (ArRand(1) <> ArRand(2)))
            ArRand(0) = ArScreens(cRand.Next(0, ArScreens.Count))
            ArRand(1) = ArScreens(cRand.Next(0, ArScreens.Count))
            ArRand(2) = ArScreens(cRand.Next(0, ArScreens.Count))
        End While

        ReDim RScreen(-1)

        Dim BaseGarvadex As New CBaseClass
        BaseGarvadex.CnGarvadex.Open()


        For Each imgid As Integer In ArRand
            Dim imgscreen As CScreen = GetImage(imgid, BaseGarvadex.CnGarvadex)
            ReDim Preserve RScreen(UBound(RScreen) + 1)
            RScreen(UBound(RScreen)) = imgscreen
        Next

        BaseGarvadex.CnGarvadex.Close()
        Return RScreen

    End Function

    Public Shared Function GetRandImage() As CScreen
        Dim ArScreens As ArrayList = GetIDs(False)
        Dim idImage As Integer

        Dim cRand As New Random
        ' Random.Next excludes its upper bound, so the index always lies between 0 and Count - 1.
        If ArScreens.Count = 0 Then Return Nothing
        idImage = ArScreens(cRand.Next(0, ArScreens.Count))
        Dim BaseGarvadex As New CBaseClass
        BaseGarvadex.CnGarvadex.Open()
        GetRandImage = GetImage(idImage, BaseGarvadex.CnGarvadex)
        BaseGarvadex.CnGarvadex.Close()
    End Function

    ''' <summary>
    ''' Wraps the shared overload with a connection that it opens and closes itself.
    ''' </summary>
    Public Shared Function GetImage(ByVal id As Integer) As CScreen
        Dim BaseGarvadex As New CBaseClass
        BaseGarvadex.CnGarvadex.Open()
        GetImage = GetImage(id, BaseGarvadex.CnGarvadex)
        BaseGarvadex.CnGarvadex.Close()
    End Function

    ''' <summary>
    ''' Fill leaves the connection in the state it found it, so callers that pass one open
    ''' connection can look up many IDs without reopening it.
    ''' </summary>
    Public Shared Function GetImage(ByVal Img_ID As Integer, ByVal cn As SqlConnection) As CScreen
        Dim Images As CScreen = Nothing
        Dim dtImages As New DataTable()
        Dim cmdImages As New SqlDataAdapter("select id, [desc], accept, datePosted, poster, total_post from images WHERE id = @Img_ID", cn)
        cmdImages.SelectCommand.Parameters.AddWithValue("@Img_ID", Img_ID)
        cmdImages.Fill(dtImages)
        ' Only the last row read is kept. Since id selects a single image this is that row, and
        ' with no match Images stays Nothing.
        For Each dr As DataRow In dtImages.Rows
            Images = New CScreen()
            Images.ID = dr.Item(0)
            Images.Desc = dr.Item(1)
            Images.Accept = dr.Item(2)
            Images.DatePosted = dr.Item(3)
            Images.Poster = dr.Item(4)
            Images.Total_Post = dr.Item(5)
        Next
        Return Images
    End Function

    ''' <summary>
    ''' Renvoie la liste des images.
    ''' </summary>
    ''' <param name="isAdmin">Inclut les images non acceptées</param>
    Public Shared Function GetImages(ByVal isAdmin As Boolean) As CScreen()
        Dim Images As CScreen() = New CScreen() {}
        Dim BaseGarvadex As New CBaseClass

        ' The MAX(ID) text never runs; CommandText is replaced below before the command executes.
        Dim CmdGetLastID As New SqlCommand("SELECT MAX(ID) from Images", _
                                            BaseGarvadex.CnGarvadex)

        Dim LastScreen As CScreen

        BaseGarvadex.CnGarvadex.Open()

        If isAdmin Then
            CmdGetLastID.CommandText = _
                            "select id, [desc], accept, DatePosted, poster, total_post from images"
        Else
            CmdGetLastID.CommandText = _
                        "select id, [desc], accept, DatePosted, poster, total_post from images WHERE accept = 1"
        End If

        ' The reader is not closed on its own; closing CnGarvadex at the end also ends it.
        Dim reader As SqlDataReader = CmdGetLastID.ExecuteReader()

        While reader.Read()
            LastScreen = New CScreen
            LastScreen.ID = reader.Item(0)
            LastScreen.Desc = reader.Item(1)
            LastScreen.Accept = reader.Item(2)
            LastScreen.DatePosted = reader.Item(3)
            LastScreen.Poster = reader.Item(4)
            LastScreen.Total_Post = reader.Item(5)

            ' The array grows one slot per row, so an empty result is a zero-length array, not
            ' Nothing.
            ReDim Preserve Images(UBound(Images) + 1)
            Images(UBound(Images)) = LastScreen

        End While
        BaseGarvadex.CnGarvadex.Close()
        Return Images
    End Function

    ''' <summary>
    ''' Accepte une image, moyen pratique pour ne pas avoir à récupèrer l'image en vb
    ''' </summary>
    ''' <param name="imageid">ID de l'image</param>
    Public Shared Sub AcceptImage(ByVal imageid As Integer)
        Dim cmdAccept As New SqlCommand
        Dim BaseGarvadex As New CBaseClass

        cmdAccept.Connection = BaseGarvadex.CnGarvadex

        BaseGarvadex.CnGarvadex.Open()

        cmdAccept.CommandText = "UPDATE [images] SET [accept] = 1 WHERE [id] = @id"
        cmdAccept.Parameters.AddWithValue("@id", imageid)
        cmdAccept.ExecuteNonQuery()

        BaseGarvadex.CnGarvadex.Close()
    End Sub

    ''' <summary>
    ''' Supprime une image de la base
    ''' </summary>
    ''' <param name="imageid">ID de l'image</param>
    Public Shared Sub DeleteImage(ByVal imageid As Integer, ByVal pImagePath As String, ByVal gImagePath As String)
        Dim BaseGarvadex As New CBaseClass

        Dim cmdDeleteImage As New SqlCommand("DELETE from Images WHERE [ID] = @id", _
                                              BaseGarvadex.CnGarvadex)
        cmdDeleteImage.Parameters.AddWithValue("@id", imageid)

        BaseGarvadex.CnGarvadex.Open()
        cmdDeleteImage.ExecuteNonQuery()

        ' The @id parameter added above stays in the command's Parameters collection, so the
        ' second DELETE reuses it without adding it again.
        cmdDeleteImage.CommandText = "DELETE from ImagePost WHERE image_id = @id"
        cmdDeleteImage.ExecuteNonQuery()
        BaseGarvadex.CnGarvadex.Close()

        If IO.File.Exists(pImagePath) Then
            IO.File.Delete(pImagePath)
        End If

        If IO.File.Exists(gImagePath) Then
            IO.File.Delete(gImagePath)
        End If

    End Sub

    ''' <summary>
    ''' Renvoie la liste des images en attente d'acceptation.
    ''' </summary>
    Public Shared Function GetNewImages() As CScreen()
        Dim Images As CScreen() = New CScreen() {}
        Dim BaseGarvadex As New CBaseClass

        Dim CmdGetLastID As New SqlCommand("SELECT MAX(ID) from Images", _
                                            BaseGarvadex.CnGarvadex)

        Dim LastScreen As CScreen

        BaseGarvadex.CnGarvadex.Open()

        CmdGetLastID.CommandText = _
                            "select id, [desc], accept, DatePosted, poster, total_post from images WHERE accept = 0"
        Dim reader As SqlDataReader = CmdGetLastID.ExecuteReader()

        While reader.Read()
            LastScreen = New CScreen
            LastScreen.ID = reader.Item(0)
            LastScreen.Desc = reader.Item(1)
            LastScreen.Accept = reader.Item(2)
            LastScreen.DatePosted = reader.Item(3)
            LastScreen.Poster = reader.Item(4)
            LastScreen.Total_Post = reader.Item(5)

            ReDim Preserve Images(UBound(Images) + 1)
            Images(UBound(Images)) = LastScreen

        End While
        BaseGarvadex.CnGarvadex.Close()
        Return Images

    End Function

    ''' <summary>
    ''' Renvoie le dernier screen.
    ''' </summary>
    Public Shared Function GetLastScreen() As CScreen
        Dim LastScreen As CScreen = Nothing

        Dim BaseGarvadex As New CBaseClass

        Dim CmdGetLastID As New SqlCommand("SELECT MAX(ID) from Images", _
                                            BaseGarvadex.CnGarvadex)

        BaseGarvadex.CnGarvadex.Open()

        ' Each group holds a single row because id is among the grouped columns, so max([id])
        ' equals id in every group. The HAVING clause therefore only filters on Accept = 1,
        ' returning all accepted images in ascending id order.
        CmdGetLastID.CommandText = _
                      "select id, [desc], accept, DatePosted, poster, total_post from images group by images.id, images.[desc], images.accept, images.datePosted, images.poster, images.total_post having [id] = max([id]) and Accept = 1 order by id"
        Dim reader As SqlDataReader = CmdGetLastID.ExecuteReader()

        ' Each row overwrites LastScreen, so the last one read, the highest accepted ID, is
        ' returned. For example, accepted IDs 3, 7 and 9 leave 9. With no accepted image the
        ' result is Nothing.
        While reader.Read()
            LastScreen = New CScreen
            LastScreen.ID = reader.Item(0)
            LastScreen.Desc = reader.Item(1)
            LastScreen.Accept = reader.Item(2)
            LastScreen.DatePosted = reader.Item(3)
            LastScreen.Poster = reader.Item(4)
            LastScreen.Total_Post = reader.Item(5)
        End While
        BaseGarvadex.CnGarvadex.Close()
        Return LastScreen
    End Function

    ''' <summary>
    ''' Récupère la liste des ID d'image
    ''' </summary>
    Public Shared Function GetIDs(ByVal isAdmin As Boolean) As ArrayList
        Dim ids As New ArrayList
        Dim BaseGarvadex As New CBaseClass

        Dim CmdGetSIDs As New SqlCommand("", BaseGarvadex.CnGarvadex)

        BaseGarvadex.CnGarvadex.Open()

        If isAdmin Then
            CmdGetSIDs.CommandText = _
                          "select id from images ORDER BY ID DESC"
        Else
            CmdGetSIDs.CommandText = _
                          "select id from images WHERE accept = 1 ORDER BY ID DESC"
        End If

        Dim reader As SqlDataReader = CmdGetSIDs.ExecuteReader()

        While reader.Read()
            ' Each ID is stored boxed as Integer, so callers can read entries back with CInt or
            ' into Integer variables.
            ids.Add(CInt(reader.Item(0)))
        End While

        BaseGarvadex.CnGarvadex.Close()

        Return ids
    End Function

    ''' <summary>
    ''' It is an instance method although it reads no instance field, so it needs a CScreen object
    ''' to call. True selects the maximum over every image, False only over accepted ones.
    ''' </summary>
    Public Function GetLastID(ByVal includeAccepted As Boolean) As Integer
        Dim BaseGarvadex As New CBaseClass

        Dim CmdGetLastID As New SqlCommand()
        If includeAccepted Then
            CmdGetLastID.CommandText = _
                     "SELECT MAX(ID) from Images"
        Else
            CmdGetLastID.CommandText = _
                    "SELECT MAX(ID) from Images WHERE Accept = 1"
        End If
        CmdGetLastID.Connection = BaseGarvadex.CnGarvadex
        BaseGarvadex.CnGarvadex.Open()
        Dim LastID As Object = CmdGetLastID.ExecuteScalar
        BaseGarvadex.CnGarvadex.Close()

        ' MAX over no rows yields DBNull, which is reported as 1.
        If LastID Is DBNull.Value Then
            GetLastID = 1
        Else
            GetLastID = LastID
        End If

        BaseGarvadex.CnGarvadex.Close()
    End Function

    ''' <summary>
    ''' Insère un nouvel image dans la base.
    ''' </summary>
    ''' <param name="desc">Description de l'image</param>
    ''' <param name="poster">Propriétaire de l'image</param>
    ''' <returns>ID de l'image inséré</returns>
    Public Shared Function Insert(ByVal desc As String, ByVal poster As String) As Integer
        Dim CmdInsertImage As New SqlCommand
        Dim BaseGarvadex As New CBaseClass

        CmdInsertImage.Connection = BaseGarvadex.CnGarvadex
        BaseGarvadex.CnGarvadex.Open()

        CmdInsertImage.CommandText = "INSERT INTO IMAGES ([Desc], poster) VALUES (@Desc, @poster); SELECT CAST(SCOPE_IDENTITY() AS int)"
        CmdInsertImage.Parameters.AddWithValue("@Desc", desc)
        ' poster is trimmed and desc is stored as given. A Nothing poster throws here, before the
        ' insert runs.
        CmdInsertImage.Parameters.AddWithValue("@poster", poster.Trim)

        Insert = CmdInsertImage.ExecuteScalar
        BaseGarvadex.CnGarvadex.Close()
    End Function

    ''' <summary>
    ''' Reads the comments of this object's ID, so ID must already be set, for example by GetImage.
    ''' The connection is never opened here because Fill opens and closes a closed connection
    ''' itself.
    ''' </summary>
    Public Function GetPostFromScreen() As CImagePost()
        Dim BaseGarvadex As New CBaseClass()
        Dim iCount As Integer = 0
        Dim daGetImagePost As SqlDataAdapter
        Dim GetImagePost As New DataTable

        Dim ImagePost As CImagePost
        Dim ArImagePost As CImagePost() = New CImagePost() {}


        daGetImagePost = New SqlDataAdapter("SELECT imagepost_id, nickname, posted_date, post_text FROM ImagePost WHERE image_id = @image_id", BaseGarvadex.CnGarvadex)
        daGetImagePost.SelectCommand.Parameters.AddWithValue("@image_id", ID)
        daGetImagePost.Fill(GetImagePost)

        ' The array is sized from the row count up front. Zero rows give ReDim(-1), an empty
        ' array, and iCount then walks 0 to Count - 1.
        ReDim ArImagePost(GetImagePost.Rows.Count - 1)

        For Each dr As DataRow In GetImagePost.Rows
            ImagePost = New CImagePost
            ImagePost.imagepost_id = dr.Item(0)
            ' image_id is copied from this screen's ID rather than selected, since the query
            ' already filtered on it.
            ImagePost.image_id = ID
            ImagePost.nickname = dr.Item(1)
            ImagePost.posted_date = dr.Item(2)
            ImagePost.post_text = dr.Item(3)

            ArImagePost(iCount) = ImagePost

            iCount += 1
        Next

        Return ArImagePost
    End Function

    ''' <summary>
    ''' Adds a comment, then raises the image's total_post by one with a separate read and write on
    ''' the same open connection. posted_date is not supplied, so its value comes from the table.
    ''' </summary>
    Public Shared Sub InsertPost(ByVal imageid As Integer, ByVal nickname As String, ByVal post_text As String)
        Dim cmdInsertPost As New SqlCommand
        Dim BaseGarvadex As New CBaseClass

        cmdInsertPost.Connection = BaseGarvadex.CnGarvadex
        BaseGarvadex.CnGarvadex.Open()

        cmdInsertPost.CommandText = "INSERT INTO ImagePost (image_id, nickname, post_text) VALUES (@image_id, @nickname, @post_text)"
        cmdInsertPost.Parameters.AddWithValue("@image_id", imageid)
        cmdInsertPost.Parameters.AddWithValue("@nickname", nickname)
        cmdInsertPost.Parameters.AddWithValue("@post_text", post_text)
        cmdInsertPost.ExecuteNonQuery()

        ' The @image_id parameter added for the insert stays in the collection and is reused by
        ' both following statements.
        cmdInsertPost.CommandText = "SELECT total_post from Images WHERE id = @image_id"
        ' An image id with no row makes ExecuteScalar return Nothing, which becomes 0, and the
        ' UPDATE then matches nothing. A stored total_post of 4 is written back as 5.
        Dim total As Integer = cmdInsertPost.ExecuteScalar
        total += 1
        cmdInsertPost.CommandText = "UPDATE Images SET total_post = @total_post WHERE id = @image_id"
        cmdInsertPost.Parameters.AddWithValue("@total_post", total)

        cmdInsertPost.ExecuteNonQuery()

        BaseGarvadex.CnGarvadex.Close()
    End Sub

End Class
