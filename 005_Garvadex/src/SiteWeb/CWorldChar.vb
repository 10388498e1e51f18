' Loads character records from the WorldChar table into CWorldChar objects. GetChar builds one
' character in full: it reads the WorldChar row, then reuses the same command and open connection
' for three more queries. These fill skill values and tags by UID, and skill titles from
' WorldSkill, closing each reader before the next ExecuteReader. GetCharsFromAccount returns only
' the base columns for each character on an account. Both methods close the reader and connection
' in Finally.
Namespace SiteWeb
Public Class CWorldChar
    Public ID As Integer
    Public UID As Long
    Public Account As String
    Public Color As String
    Public P As String
    Public Title As String
    Public OStr As Integer
    Public OInt As Integer
    Public ODex As Integer
    Public Str As Integer
    Public Int As Integer
    Public Dex As Integer
    Public Name As String
    Public Race As String
    ''' <summary>
    ''' A bound of 54 gives 55 slots, indexes 0 to 54. Skills is indexed directly by SkillID, and
    ''' SkillsName by the row position in WorldSkill.
    ''' </summary>
    Public Skills(54) As Integer
    Public SkillsName(54) As String
    ''' <summary>
    ''' Holds the CTag objects that GetChar adds.
    ''' </summary>
    Public Tags As New ArrayList

    Public Shared Function GetChar(ByVal ID As Integer) As CWorldChar
        Dim WorldChar As CWorldChar = Nothing
        Dim Base As New CBaseClass
        Dim Command As New SqlClient.SqlCommand("SELECT ID, UID, Account, Color, P, Title, OStr, OInt, ODex, Str, Int, Dex, Name, Race from WorldChar WHERE ID = @ID", Base.CnGarvadex)
        Command.Parameters.AddWithValue("@ID", ID)
        Base.CnGarvadex.Open()
        Dim Reader As SqlClient.SqlDataReader = Nothing
        Try
        Reader = Command.ExecuteReader
        ' If several rows match, the last replaces the earlier ones. If none match, WorldChar
        ' stays Nothing and the UID lookup below reads a member of Nothing, so ID must exist.
        While Reader.Read
            WorldChar = New CWorldChar
            WorldChar.ID = Reader(0)
            WorldChar.UID = Reader(1)
            WorldChar.Account = Reader(2)
            WorldChar.Color = Reader(3)
            WorldChar.P = Reader(4)
            WorldChar.Title = Reader(5)
            WorldChar.OStr = Reader(6)
            WorldChar.OInt = Reader(7)
            WorldChar.ODex = Reader(8)
            WorldChar.Str = Reader(9)
            WorldChar.Int = Reader(10)
            WorldChar.Dex = Reader(11)
            WorldChar.Name = Reader(12)
            WorldChar.Race = Reader(13)
        End While
        Reader.Close()
        Command.CommandText = "SELECT SkillID, SkillValue from WorldCharSkill where UID = @UID"
        ' @ID stays in the collection. The @UID added here is reused unchanged by the WorldTag
        ' query, so this step must come first.
        Command.Parameters.AddWithValue("@UID", WorldChar.UID)
        Reader = Command.ExecuteReader
        While Reader.Read
            ' SkillID is used as the array index, so it must lie between 0 and 54. Skills with no
            ' row keep 0.
            WorldChar.Skills(Reader(0)) = Reader(1)
        End While
        Reader.Close()

        Command.CommandText = "SELECT TagName, TagValue from WorldTag where UID = @UID"
        Reader = Command.ExecuteReader
        While Reader.Read
            Dim Tag As New CTag
            Tag.Name = Reader(0)
            Tag.Value = Reader(1)
            WorldChar.Tags.Add(Tag)
        End While
        Reader.Close()

        ' i starts at 0, so the first WorldSkill row goes to SkillsName(0). Names follow the order
        ' in which the server returns rows, and at most 55 fit.
        Dim i As Integer
        Command.CommandText = "SELECT Title from WorldSkill"
        Reader = Command.ExecuteReader
        While Reader.Read
            WorldChar.SkillsName(i) = Reader(0)
            i += 1
        End While
        Reader.Close()

        Finally
            ' Closes whichever reader is current if an exception leaves the Try.
            If Reader IsNot Nothing Then Reader.Close()
            Base.CnGarvadex.Close()
        End Try
        Return WorldChar

    End Function

    ''' <summary>
    ''' Skills, SkillsName and Tags stay at their defaults. No match returns an empty array.
    ''' </summary>
    Public Shared Function GetCharsFromAccount(ByVal Account As String) As CWorldChar()
        Dim Chars(-1) As CWorldChar
        Dim Base As New CBaseClass
        Dim Command As New SqlClient.SqlCommand("SELECT ID, UID, Account, Color, P, Title, OStr, OInt, ODex, Str, Int, Dex, Name, Race from WorldChar WHERE Account = @Account", Base.CnGarvadex)
        Command.Parameters.AddWithValue("@Account", Account)
        Base.CnGarvadex.Open()
        Dim Reader As SqlClient.SqlDataReader = Nothing
        Try
        Reader = Command.ExecuteReader
        While Reader.Read
            ' Adds one slot per row: ReDim Preserve Chars(Chars.Length) turns length 1 into length
            ' 2, and UBound then points at the new element filled below.
            ReDim Preserve Chars(Chars.Length)
            Chars(UBound(Chars)) = New CWorldChar
            Chars(UBound(Chars)).ID = Reader(0)
            Chars(UBound(Chars)).UID = Reader(1)
            Chars(UBound(Chars)).Account = Reader(2)
            Chars(UBound(Chars)).Color = Reader(3)
            Chars(UBound(Chars)).P = Reader(4)
            Chars(UBound(Chars)).Title = Reader(5)
            Chars(UBound(Chars)).OStr = Reader(6)
            Chars(UBound(Chars)).OInt = Reader(7)
            Chars(UBound(Chars)).ODex = Reader(8)
            Chars(UBound(Chars)).Str = Reader(9)
            Chars(UBound(Chars)).Int = Reader(10)
            Chars(UBound(Chars)).Dex = Reader(11)
            Chars(UBound(Chars)).Name = Reader(12)
            Chars(UBound(Chars)).Race = Reader(13)
        End While

        Finally
            If Reader IsNot Nothing Then Reader.Close()
            Base.CnGarvadex.Close()
        End Try
        Return Chars

    End Function
End Class
End Namespace
