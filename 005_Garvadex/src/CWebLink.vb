''' <summary>
''' Reads and writes rows of tblWebLink, mapping PK_WebLink, URL_Link and URL_Name onto the ID, Link
''' and Name properties. Each shared method builds its own CBaseClass, binds a parameterized
''' SqlCommand to its CnGarvadex connection and opens it. It then runs one statement and closes the
''' connection in a Finally block, so no connection stays open between calls and no call order is
''' required.
''' </summary>
Public Class CWebLink
    Private xID As Integer
    Private xName As String
    Private xLink As String

    Property Name() As String
        Get
            Return xName
        End Get
        Set(ByVal value As String)
            xName = value
        End Set
    End Property
    Property Link() As String
        Get
            Return xLink
        End Get
        Set(ByVal value As String)
            xLink = value
        End Set
    End Property
    Property ID() As Integer
        Get
            Return xID
        End Get
        Set(ByVal value As Integer)
            xID = value
        End Set
    End Property

    ''' <summary>
    ''' Matches the row by t.ID and overwrites both URL_Link and URL_Name. The affected-row count is
    ''' discarded, so an ID with no row changes nothing and reports nothing.
    ''' </summary>
    Public Shared Sub UpdateLink(ByVal t As CWebLink)
        Dim Base As New CBaseClass
        Dim Command As New SqlClient.SqlCommand
        Command.CommandText = "UPDATE tblWebLink SET URL_Link = @Link, URL_Name = @Name WHERE PK_WebLink = @ID"
        Command.Connection = Base.CnGarvadex
        Command.Parameters.AddWithValue("@Link", t.Link)
        Command.Parameters.AddWithValue("@Name", t.Name)
        Command.Parameters.AddWithValue("@ID", t.ID)
        Base.CnGarvadex.Open()
        Try
            Command.ExecuteNonQuery()
        Finally
            Base.CnGarvadex.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Returns Nothing when no row has linkid, so callers must check the result. Each row read
    ''' replaces Link with a fresh object, so the last row returned wins.
    ''' </summary>
    Public Shared Function GetLink(ByVal linkid As Integer) As CWebLink
        Dim Link As CWebLink = Nothing
        Dim Base As New CBaseClass
        Dim Command As New SqlClient.SqlCommand
        Command.CommandText = "SELECT PK_WebLink, URL_Link, URL_Name from tblWebLink WHERE PK_WebLink = @ID"
        Command.Connection = Base.CnGarvadex
        Command.Parameters.AddWithValue("@ID", linkid)
        Base.CnGarvadex.Open()
        Try
            Using Reader As SqlClient.SqlDataReader = Command.ExecuteReader
                While Reader.Read
                    Link = New CWebLink
                    Link.ID = Reader(0)
                    Link.Link = Reader(1)
                    Link.Name = Reader(2)
                End While
            End Using
        Finally
            Base.CnGarvadex.Close()
        End Try
        Return Link
    End Function
    Public Shared Function GetLinks() As CWebLink()
        ' Starts as a zero-length array, so an empty table yields an empty array rather than
        ' Nothing.
        Dim links(-1) As CWebLink
        Dim Base As New CBaseClass
        Dim Command As New SqlClient.SqlCommand
        Command.CommandText = "SELECT PK_WebLink, URL_Link, URL_Name from tblWebLink"
        Command.Connection = Base.CnGarvadex
        Base.CnGarvadex.Open()
        Try
            Using Reader As SqlClient.SqlDataReader = Command.ExecuteReader
                While Reader.Read
                    Dim Link As New CWebLink
                    Link.ID = Reader(0)
                    Link.Link = Reader(1)
                    Link.Name = Reader(2)
                    ' Grows the array by one slot per row. With Length 2, ReDim links(2) makes
                    ' three slots, and UBound 2 is the new one filled next. Each step copies the
                    ' array.
                    ReDim Preserve links(links.Length)
                    links(UBound(links)) = Link
                End While
            End Using
        Finally
            Base.CnGarvadex.Close()
        End Try
        Return links
    End Function
    Public Shared Sub DeleteLink(ByVal linkid As Integer)
        Dim Base As New CBaseClass
        Dim Command As New SqlClient.SqlCommand
        Command.CommandText = "DELETE FROM tblweblink where PK_WebLink = @ID"
        Command.Connection = Base.CnGarvadex
        Command.Parameters.AddWithValue("@ID", linkid)
        ' Command.Connection is the same CnGarvadex object assigned above. An unknown linkid
        ' deletes nothing and raises no error.
        Command.Connection.Open()
        Try
            Command.ExecuteNonQuery()
        Finally
            Command.Connection.Close()
        End Try
    End Sub
    ''' <summary>
    ''' No ID is passed or returned, so a caller that needs the new row's PK_WebLink must read it
    ''' back, for example through GetLinks.
    ''' </summary>
    Public Shared Sub AddLink(ByVal name As String, ByVal link As String)
        Dim Base As New CBaseClass
        Dim Command As New SqlClient.SqlCommand
        Command.CommandText = "INSERT INTO tblweblink (URL_Link, URL_Name) VALUES (@Link, @Name)"
        Command.Connection = Base.CnGarvadex
        Command.Parameters.AddWithValue("@link", link)
        Command.Parameters.AddWithValue("@name", name)
        Command.Connection.Open()
        Try
            Command.ExecuteNonQuery()
        Finally
            Command.Connection.Close()
        End Try
    End Sub

End Class
