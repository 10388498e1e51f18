''' <summary>
''' Represents one record of the Anims table together with its AnimData entries, and carries out its
''' own database reads and writes. Each method builds a new CBaseClass and uses its CnGarvadex
''' connection, opening it just before the command runs and closing it afterwards. A caller fills
''' the header fields through the ID constructor or GetFrom, then calls GetAnim to append the
''' entries to Anims. DeleteAnimData removes one entry from both the table and the list,
''' SaveAnimData updates one entry, and Save writes the header fields back by ID. PostAnimData
''' inserts a new entry for this anim and reads its ID back on the same connection.
''' </summary>
Public Class CAnim

    Private xID As Integer
    Private xTitre As String
    Private xIntro As String
    Private xIsFinish As Boolean
    Private xGM As String
    Private xDate As DateTime

    ''' <summary>
    ''' Both constructors create this list. GetAnim appends to it without clearing it first, and
    ''' DeleteAnimData removes from it.
    ''' </summary>
    Public xAnims As ArrayList

    Public Property GM() As String
        Get
            Return xGM
        End Get
        Set(ByVal Value As String)
            xGM = Value
        End Set
    End Property
    Public ReadOnly Property Anims() As ArrayList
        Get
            Return xAnims
        End Get
    End Property

    ''' <summary>
    ''' Deletes the AnimData row whose ID equals a.ID, then removes the same object from Anims. If a
    ''' is not in the list, the row is still deleted and ArrayList.Remove leaves the list as it was.
    ''' </summary>
    Public Sub DeleteAnimData(ByVal a As CAnimData)
        Dim mSqlCommand As New SqlClient.SqlCommand
        Dim mDBase As New CBaseClass

        mSqlCommand.Connection = mDBase.CnGarvadex
        mSqlCommand.CommandText = "DELETE FROM AnimData Where ID = @ID"
        mSqlCommand.Parameters.AddWithValue("@ID", a.ID)
        mDBase.CnGarvadex.Open()
        mSqlCommand.ExecuteNonQuery()
        mDBase.CnGarvadex.Close()
        xAnims.Remove(a)
    End Sub

    ''' <summary>
    ''' Shared. It reads every row of Anims into a new CAnim. Only the header fields are filled;
    ''' each result's Anims list is empty until GetAnim is called on it.
    ''' </summary>
    Public Shared Function GetAllAnims() As ArrayList
        Dim results As New ArrayList
        Dim mSqlCommand As New SqlClient.SqlCommand
        Dim mDBase As New CBaseClass
        Dim ianim As CAnim

        mSqlCommand.Connection = mDBase.CnGarvadex
        mSqlCommand.CommandText = "SELECT ID, Intro, Titre, IsFinish, Gm, Temps From Anims"
        mDBase.CnGarvadex.Open()
        Dim reader As SqlClient.SqlDataReader = Nothing
        Try
        ' The reader is assigned inside Try, so the Finally block closes the reader and the
        ' connection even when a row fails to convert.
        reader = mSqlCommand.ExecuteReader
        Do While reader.Read
            ianim = New CAnim
            ' Item indexes follow the column order of the SELECT above, so reordering that list
            ' without changing these indexes would put values in the wrong fields.
            ianim.xID = reader.Item(0)
            ianim.xIntro = reader.Item(1)
            ianim.xTitre = reader.Item(2)
            ianim.xIsFinish = reader.Item(3)
            ianim.xGM = reader.Item(4)
            ianim.xDate = CDate(reader.Item(5))
            results.Add(ianim)
        Loop
        Finally
        If reader IsNot Nothing Then reader.Close()
        mDBase.CnGarvadex.Close()
        End Try
        Return results
    End Function

    ''' <summary>
    ''' Updates Texte, GM and GMOnly of the row with a.ID. The text is stored exactly as given,
    ''' unlike PostAnimData, which HTML-encodes it. Neither the Anims list nor the entry's Date is
    ''' touched.
    ''' </summary>
    Public Sub SaveAnimData(ByVal a As CAnimData)
        Dim mSqlCommand As New SqlClient.SqlCommand
        Dim mDBase As New CBaseClass

        mSqlCommand.Connection = mDBase.CnGarvadex
        mSqlCommand.CommandText = "UPDATE AnimData SET Texte = @Texte, GM = @GM, GMOnly = @GMOnly Where ID = @ID"
        mSqlCommand.Parameters.AddWithValue("@Texte", a.Texte)
        mSqlCommand.Parameters.AddWithValue("@GM", a.GM)
        mSqlCommand.Parameters.AddWithValue("@GMOnly", a.GMOnly)
        mSqlCommand.Parameters.AddWithValue("@ID", a.ID)
        mDBase.CnGarvadex.Open()
        mSqlCommand.ExecuteNonQuery()
        mDBase.CnGarvadex.Close()
    End Sub

    ''' <summary>
    ''' Inserts an AnimData row tied to xID and stores the text HTML-encoded, so "&lt;b&gt;" is
    ''' saved as "&amp;lt;b&amp;gt;". It then runs a second command on the still-open connection to
    ''' get the new row's ID.
    ''' </summary>
    Public Sub PostAnimData(ByVal aTexte As String, ByVal aGM As String, ByVal aGMOnly As Boolean)
        Dim mSqlCommand As New SqlClient.SqlCommand
        Dim mSqlCommand2 As New System.Data.SqlClient.SqlCommand
        Dim mDBase As New CBaseClass

        mSqlCommand.Connection = mDBase.CnGarvadex
        mSqlCommand.CommandText = "INSERT INTO AnimData (AnimID, Texte, GM, GMOnly) VALUES (@AnimID, @Texte, @GM, @GMOnly)"
        mSqlCommand.Parameters.AddWithValue("@AnimID", xID)
        mSqlCommand.Parameters.AddWithValue("@Texte", System.Web.HttpUtility.HtmlEncode(aTexte))
        mSqlCommand.Parameters.AddWithValue("@GM", aGM)
        mSqlCommand.Parameters.AddWithValue("@GMOnly", aGMOnly)
        mDBase.CnGarvadex.Open()
        mSqlCommand.ExecuteNonQuery()

        mSqlCommand2.Connection = mDBase.CnGarvadex
        ' Takes the highest ID among this anim's entries. That is the row just inserted only as
        ' long as IDs increase and no other insert for the same anim happens between the two
        ' commands.
        mSqlCommand2.CommandText = "select max(id) from AnimData where animid = @AnimID"
        ' ID returns xID, so this is the same value bound to @AnimID in the insert.
        mSqlCommand2.Parameters.AddWithValue("@AnimID", ID)

        Dim newid As Integer = mSqlCommand2.ExecuteScalar

        Dim a As New CAnimData
        a.Anim = Me
        a.GM = aGM
        a.Texte = System.Web.HttpUtility.HtmlEncode(aTexte)
        a.ID = newid
        a.GMOnly = aGMOnly
        a.Date = Date.Now

        mDBase.CnGarvadex.Close()
    End Sub

    Public ReadOnly Property ID() As Integer
        Get
            Return xID
        End Get
    End Property
    Public Property Titre() As String
        Get
            Return xTitre
        End Get
        Set(ByVal Value As String)
            xTitre = Value
        End Set
    End Property
    Public Property Intro() As String
        Get
            Return xIntro
        End Get
        Set(ByVal Value As String)
            xIntro = Value
        End Set
    End Property
    Public Property isFinish() As Boolean
        Get
            Return xIsFinish
        End Get
        Set(ByVal Value As Boolean)
            xIsFinish = Value
        End Set
    End Property
    ''' <summary>
    ''' Loads the header fields of the anim with animID into this instance. xID is set only inside
    ''' the loop, so when no row matches, every field keeps its earlier value. Entries are not
    ''' loaded here.
    ''' </summary>
    Public Sub GetFrom(ByVal animID As Integer)
        Dim mSqlCommand As New SqlClient.SqlCommand
        Dim mDBase As New CBaseClass

        mSqlCommand.Connection = mDBase.CnGarvadex
        mSqlCommand.CommandText = "SELECT Intro, Titre, IsFinish, GM, Temps From Anims Where ID = @ID"
        mSqlCommand.Parameters.AddWithValue("@ID", animID)
        mDBase.CnGarvadex.Open()
        Dim reader As SqlClient.SqlDataReader
        reader = mSqlCommand.ExecuteReader
        Do While reader.Read
            xID = animID
            xIntro = reader.Item(0)
            xTitre = reader.Item(1)
            xIsFinish = reader.Item(2)
            xGM = reader.Item(3)
            xDate = CDate(reader.Item(4))
        Loop
        reader.Close()
        mDBase.CnGarvadex.Close()
    End Sub
    ''' <summary>
    ''' Reads every AnimData row whose AnimID equals this instance's ID and appends each one to
    ''' Anims as a CAnimData that points back to Me. ID must already be set by the ID constructor or
    ''' by GetFrom; with ID 0 the query looks for AnimID 0.
    ''' </summary>
    Public Sub GetAnim()
        Dim mSqlCommand As New SqlClient.SqlCommand
        Dim mDBase As New CBaseClass
        Dim n As CAnimData

        mSqlCommand.Connection = mDBase.CnGarvadex
        mSqlCommand.CommandText = "SELECT ID, Texte, GM, GMOnly, Temps from AnimData Where AnimID = @AnimID"
        mSqlCommand.Parameters.AddWithValue("@AnimID", ID)

        mDBase.CnGarvadex.Open()
        Dim reader As SqlClient.SqlDataReader
        reader = mSqlCommand.ExecuteReader
        Do While reader.Read
            n = New CAnimData
            n.ID = CInt(reader.Item(0))
            n.Anim = Me
            n.Texte = CStr(reader.Item(1))
            n.GM = CStr(reader.Item(2))
            n.GMOnly = CBool(reader.Item(3))
            n.Date = CDate(reader.Item(4))
            xAnims.Add(n)
        Loop
        reader.Close()
        mDBase.CnGarvadex.Close()
    End Sub

    Public Sub New()
        xAnims = New ArrayList
    End Sub

    ''' <summary>
    ''' Loads the header fields like GetFrom, but takes ID from the row itself. When no row matches,
    ''' ID stays 0, and Save then refuses to run.
    ''' </summary>
    Public Sub New(ByVal animID As Integer)

        xAnims = New ArrayList

        Dim mSqlCommand As New SqlClient.SqlCommand
        Dim mDBase As New CBaseClass

        mSqlCommand.Connection = mDBase.CnGarvadex
        mSqlCommand.CommandText = "SELECT ID, Intro, Titre, IsFinish, GM, temps From Anims Where ID = @ID"
        mSqlCommand.Parameters.AddWithValue("@ID", animID)

        mDBase.CnGarvadex.Open()
        Dim reader As SqlClient.SqlDataReader
        reader = mSqlCommand.ExecuteReader
        Do While reader.Read
            xID = CInt(reader.Item(0))
            xIntro = CStr(reader.Item(1))
            xTitre = CStr(reader.Item(2))
            xIsFinish = CBool(reader.Item(3))
            xGM = CStr(reader.Item(4))
            [Date] = CDate(reader.Item(5))
        Loop
        reader.Close()
        mDBase.CnGarvadex.Close()
    End Sub
    Public Sub Save()
        ' xID is set only by reading a row, so 0 means no anim was loaded and there is no row to
        ' update.
        If xID = 0 Then Throw New Exception("ID is 0")
        Dim mDBase As New CBaseClass
        Dim myCommand As New SqlClient.SqlCommand
        Dim reader As SqlClient.SqlDataReader

        myCommand.Connection = mDBase.CnGarvadex
        myCommand.CommandText = "UPDATE Anims SET Intro = @Intro, Titre = @Titre, IsFinish = @IsFinish, GM = @GM Where ID = @ID"
        myCommand.Parameters.AddWithValue("@Intro", xIntro)
        myCommand.Parameters.AddWithValue("@Titre", xTitre)
        myCommand.Parameters.AddWithValue("@IsFinish", xIsFinish)
        myCommand.Parameters.AddWithValue("@GM", xGM)
        myCommand.Parameters.AddWithValue("@ID", xID)

        mDBase.CnGarvadex.Open()
        ' An UPDATE returns no result set, so Read returns False straight away and the loop body
        ' never changes the fields. The update itself still runs when ExecuteReader is called.
        reader = myCommand.ExecuteReader
        Do While reader.Read
            xID = reader.Item(0)
            xIntro = reader.Item(1)
            xTitre = reader.Item(2)
            xIsFinish = reader.Item(3)
            xGM = reader.Item(4)
        Loop
        reader.Close()
        mDBase.CnGarvadex.Close()
    End Sub
    Public Property [Date]() As DateTime
        Get
            Return xDate
        End Get
        Set(ByVal value As DateTime)
            xDate = value
        End Set
    End Property
End Class
