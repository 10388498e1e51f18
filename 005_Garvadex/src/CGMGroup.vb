' Loads, lists, saves and deletes team-type groups stored in tblTeamType, and manages the
' free-text descriptions attached to each group in tblTeamTypeDesc. Each database method builds
' its own CBaseClass and uses its CnGarvadex connection, opening and closing it around its own
' work, so no connection is held between calls. Rows become objects only through GetFromDataRow,
' which fills the private fields directly and then calls ClearCacheAfterSave. Save chooses insert
' or update from the inherited IsNew, and then pushes the group's InGameAccess to the account of
' every GM whose FK_TeamType matches. Delete refuses while tblTeammember still references the
' group.
Imports System.Data.SqlClient

Public Class CGMGroup
    Inherits CBaseObj

#Region "SQL request"
    ''' <summary>
    ''' GetFromDataRow reads these columns by position 0 to 5, so adding or reordering columns must
    ''' be mirrored there; callers append their own WHERE or ORDER BY clause, hence the trailing
    ''' space.
    ''' </summary>
    Const SQL_SELECT As String = _
        "SELECT PK_TeamType, TeamType_NomM, TeamType_NomF, " & _
        "TeamType_IngameAccess, TeamType_IsShow, nHueID " & _
        "FROM tblTeamType "
    ''' <summary>
    ''' Save appends a SCOPE_IDENTITY select to this text so the new key comes back in the same
    ''' round trip.
    ''' </summary>
    Const SQL_INSERT As String = _
        "INSERT INTO TblTeamType (TeamType_NomM, TeamType_NomF, " & _
        "TeamType_InGameAccess, TeamType_IsShow, nHueID) " & _
        "VALUES (@TeamType_NomM, @TeamType_NomF, " & _
        "@TeamType_InGameAccess, @TeamType_IsShow, @nHueID)"
    Const SQL_UPDATE As String = _
    "UPDATE TblTeamType SET " & _
    "TeamType_NomM = @TeamType_NomM, " & _
    "TeamType_NomF = @TeamType_NomF, " & _
    "TeamType_InGameAccess = @TeamType_InGameAccess, " & _
    "TeamType_IsShow = @TeamType_IsShow, " & _
    "nHueID = @nHueID"
#End Region

    ''Private
    Dim xPK_TeamType As Integer = 0
    ''' <summary>
    ''' Defaults for an object created with New: access level 1, hidden, empty names and hue 0; a
    ''' loaded object has all of them overwritten by GetFromDataRow.
    ''' </summary>
    Dim xInGameAccess As Integer = 1
    Dim xIsShow As Boolean = False
    Dim xTeamType_NomM As String = ""
    Dim xTeamType_NomF As String = ""
    Dim xnHueID As Integer = 0

#Region "Properties"
    ''Public
    Public ReadOnly Property PK_TeamType() As Integer
        Get
            ' Only GetFromDataRow and Save assign the key, so it stays 0 on a group that was never
            ' loaded or saved.
            Return xPK_TeamType
        End Get
    End Property

    Public Property TeamType_NomM() As String
        Get
            Return xTeamType_NomM
        End Get

        Set(ByVal Value As String)
            xTeamType_NomM = Value
        End Set
    End Property

    Public Property TeamType_NomF() As String
        Get
            Return xTeamType_NomF
        End Get

        Set(ByVal Value As String)
            xTeamType_NomF = Value
        End Set
    End Property

    Public Property InGameAccess() As Integer
        Get
            Return xInGameAccess
        End Get

        Set(ByVal Value As Integer)
            xInGameAccess = Value
        End Set
    End Property

    Public Property IsShow() As Boolean
        Get
            Return xIsShow
        End Get

        Set(ByVal Value As Boolean)
            xIsShow = Value
        End Set
    End Property

    Public Property nHueID() As Integer
        Get
            Return xnHueID
        End Get

        Set(ByVal Value As Integer)
            xnHueID = Value
        End Set
    End Property
#End Region

#Region "Constructor"

    ''' <summary>
    ''' The loop keeps the last row read, so the result stays Nothing when no row has the key.
    ''' </summary>
    Public Shared Function GetGroup(ByVal PK_TeamType As Integer) As CGMGroup
        Dim GarvadexObj As New CBaseClass
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Dim Group As CGMGroup = Nothing

        da = New SqlDataAdapter( _
            SQL_SELECT & _
            " WHERE PK_TeamType = @PK_TeamType", _
         GarvadexObj.CnGarvadex)
        da.SelectCommand.Parameters.AddWithValue("@PK_TeamType", PK_TeamType)
        ' Fill opens and closes the connection itself when it is closed, unlike the
        ' SqlCommand-based methods below, which open it explicitly.
        da.Fill(dt)
        For Each r As DataRow In dt.Rows
            Group = GetFromDataRow(r)
        Next
        Return Group
    End Function

    ''' <summary>
    ''' Maps a tblTeamType row by column position as laid out in SQL_SELECT; passing Obj refreshes
    ''' that instance in place instead of creating a new one. The implicit conversions fail on
    ''' DBNull, so every selected column must hold a value.
    ''' </summary>
    Private Shared Function GetFromDataRow(ByVal r As DataRow, Optional ByVal Obj As CGMGroup = Nothing) As CGMGroup
        If Obj Is Nothing Then Obj = New CGMGroup
        With Obj
            .xPK_TeamType = r(0)
            .xTeamType_NomM = r(1)
            .xTeamType_NomF = r(2)
            .xInGameAccess = r(3)
            .xIsShow = r(4)
            .xnHueID = r(5)
            .ClearCacheAfterSave()
        End With
        Return Obj
    End Function

    ''' <summary>
    ''' Returns every group with the highest access level first, then by TeamType_NomM; with no rows
    ''' the array is declared with upper bound -1 and comes back empty rather than Nothing.
    ''' </summary>
    Public Shared Function GetGroups() As CGMGroup()
        Dim GarvadexObj As New CBaseClass
        Dim da As SqlDataAdapter
        Dim dt As New DataTable
        Dim i As Integer = 0

        da = New SqlDataAdapter(SQL_SELECT & _
                                " ORDER BY TeamType_InGameAccess DESC, " & _
                                "TeamType_NomM ASC", GarvadexObj.CnGarvadex)
        da.Fill(dt)
        ' Sized from the row count before the loop, with i as the write position.
        Dim Groups(dt.Rows.Count - 1) As CGMGroup
        For Each r As DataRow In dt.Rows
            Groups(i) = GetFromDataRow(r)
            i += 1
        Next r
        Return Groups
    End Function

    ''' <summary>
    ''' Joins both names with a comma, so names "A" and "B" give "A, B"; an unknown ID leaves the
    ''' result as "".
    ''' </summary>
    Public Shared Function GetGroupName(ByVal ID As Integer) As String
        Dim GarvadexObj As New CBaseClass
        Dim cmd As SqlCommand
        Dim rd As SqlDataReader = Nothing
        Dim Name As String = ""
        cmd = New SqlCommand
        cmd.CommandText = "SELECT TeamType_NomM, TeamType_NomF " & _
            "FROM tblTeamType WHERE PK_TeamType = @ID"
        cmd.Parameters.AddWithValue("@ID", ID)
        cmd.Connection = GarvadexObj.CnGarvadex
        ' Opened before the Try, so a failed Open leaves nothing to close; once inside, the
        ' Finally closes the reader and connection even when a read throws.
        cmd.Connection.Open()
        Try
            rd = cmd.ExecuteReader()
            While rd.Read
                Name = rd.Item("TeamType_NomM") & ", " & rd.Item("TeamType_NomF")
            End While
        Finally
            If rd IsNot Nothing Then rd.Close()
            cmd.Connection.Close()
        End Try
        Return Name
    End Function

    ''' <summary>
    ''' Instance method keyed on this object's PK_TeamType, so a group that was never loaded or
    ''' saved queries FK_TeamType = 0. The array starts empty and gains one slot per row, so no rows
    ''' gives an empty array.
    ''' </summary>
    Public Function GetDescriptions() As S_GMDescription()
        Dim GarvadexObj As New CBaseClass
        Dim cmd As SqlCommand
        Dim arr(-1) As S_GMDescription

        cmd = New SqlCommand("SELECT [PK_TeamTypeDesc], [Desc] " & _
                             "from [tblTeamTypeDesc] " & _
                             "where [FK_TeamType] = @FK_TeamType", _
                             GarvadexObj.CnGarvadex)
        cmd.Parameters.AddWithValue("@FK_TeamType", PK_TeamType)
        cmd.Connection.Open()
        Dim rd As SqlDataReader = Nothing
        Try
            rd = cmd.ExecuteReader()
            While rd.Read()
                Dim Desc As S_GMDescription
                Desc.ID = rd(0)
                Desc.Desc = rd(1)
                ' Using the old length as the new upper bound adds exactly one slot: length 2
                ' becomes bounds 0..2, and UBound then addresses the new slot 2.
                ReDim Preserve arr(arr.Length)
                arr(UBound(arr)) = Desc
            End While
        Finally
            If rd IsNot Nothing Then rd.Close()
            cmd.Connection.Close()
        End Try
        Return arr
    End Function

    ''' <summary>
    ''' Shared and keyed by an explicit group id, so it can be called without loading the group
    ''' first.
    ''' </summary>
    Public Shared Sub AddDesc(ByVal groupid As Integer, ByVal desc As String)
        Dim GarvadexObj As New CBaseClass
        Dim cmd As SqlCommand

        cmd = New SqlCommand( _
            "INSERT INTO [tblTeamTypeDesc] ([FK_TeamType], [Desc]) " & _
            "VALUES (@ID, @Desc)", _
            GarvadexObj.CnGarvadex)
        cmd.Parameters.AddWithValue("@ID", groupid)
        cmd.Parameters.AddWithValue("@Desc", desc)
        cmd.Connection.Open()
        cmd.ExecuteNonQuery()
        cmd.Connection.Close()
    End Sub

    ''' <summary>
    ''' Removes one description by its own key PK_TeamTypeDesc, which is the ID returned in
    ''' S_GMDescription.
    ''' </summary>
    Public Shared Sub RemoveDesc(ByVal descid As Integer)
        Dim GarvadexObj As New CBaseClass
        Dim cmd As SqlCommand
        cmd = New SqlCommand( _
            "DELETE FROM [tblTeamTypeDesc] " & _
            "WHERE [PK_TeamTypeDesc] = @ID", _
            GarvadexObj.CnGarvadex)
        cmd.Parameters.AddWithValue("@ID", descid)
        cmd.Connection.Open()
        cmd.ExecuteNonQuery()
        cmd.Connection.Close()
    End Sub

    ''' <summary>
    ''' Deletes every description of one group, matched on FK_TeamType; Delete below only counts
    ''' tblTeammember and deletes from TblTeamType.
    ''' </summary>
    Public Shared Sub RemoveAll(ByVal groupid As Integer)
        Dim GarvadexObj As New CBaseClass
        Dim cmd As SqlCommand
        cmd = New SqlCommand( _
            "DELETE FROM [tblTeamTypeDesc] " & _
            "WHERE [FK_TeamType] = @ID", _
            GarvadexObj.CnGarvadex)
        cmd.Parameters.AddWithValue("@ID", groupid)
        cmd.Connection.Open()
        cmd.ExecuteNonQuery()
        cmd.Connection.Close()
    End Sub
#End Region

    ''' <summary>
    ''' The group's key is first counted in tblTeammember; any remaining member raises an exception
    ''' whose French message says the group must be empty, and nothing is deleted.
    ''' </summary>
    Public Overrides Sub Delete(ByVal clogin As String)
        Dim GarvadexObj As New CBaseClass
        Dim cmd As SqlCommand
        Dim i As Integer
        cmd = New SqlCommand( _
            "SELECT count(*) from TblTeammember WHERE FK_TeamType = @PK_TeamType", _
            GarvadexObj.CnGarvadex)
        cmd.Parameters.AddWithValue("@PK_TeamType", xPK_TeamType)
        cmd.Connection.Open()
        ' ExecuteScalar returns count(*) as an Object, which is converted implicitly to Integer.
        i = cmd.ExecuteScalar
        cmd.Connection.Close()

        If i > 0 Then
            Throw New Exception( _
            "Il y a des GMs dans ce groupe ; le groupe doit être vide.")
        End If

        ' Reuses the same command and its @PK_TeamType parameter, changing only the text, so the
        ' delete targets the key just counted.
        cmd.CommandText = _
            "DELETE from TblTeamType WHERE PK_TeamType = @PK_TeamType"
        cmd.Connection.Open()
        cmd.ExecuteNonQuery()
        cmd.Connection.Close()
    End Sub

    Public Overrides Sub Save(ByVal clogin As String)
        Dim GarvadexObj As New CBaseClass
        Dim cmd As New SqlCommand
        Dim oldGroup As CGMGroup = Nothing

        cmd.Connection = GarvadexObj.CnGarvadex

        If IsNew Then
            cmd.CommandText = SQL_INSERT & "; SELECT CAST(SCOPE_IDENTITY() AS int)"
        Else
            oldGroup = CGMGroup.GetGroup(PK_TeamType)
            ' Unlike SQL_UPDATE, this text ends with WHERE PK_TeamType = @PK_TeamType, so only
            ' this group's row changes.
            cmd.CommandText = _
                "UPDATE TblTeamType SET " & _
                "TeamType_NomM = @TeamType_NomM, " & _
                "TeamType_NomF = @TeamType_NomF, " & _
                "TeamType_InGameAccess = @TeamType_InGameAccess, " & _
                "TeamType_IsShow = @TeamType_IsShow, " & _
                "nHueID = @nHueID " & _
                "WHERE PK_TeamType = @PK_TeamType"
            ' The update passes the key in; on insert the database assigns it.
            cmd.Parameters.AddWithValue("@PK_TeamType", PK_TeamType)
        End If
        ' These five parameters are shared by both statements; the key parameter is added only in
        ' the update branch.
        cmd.Parameters.AddWithValue("@TeamType_NomM", xTeamType_NomM)
        cmd.Parameters.AddWithValue("@TeamType_NomF", xTeamType_NomF)
        cmd.Parameters.AddWithValue("@TeamType_InGameAccess", xInGameAccess)
        cmd.Parameters.AddWithValue("@TeamType_IsShow", xIsShow)
        cmd.Parameters.AddWithValue("@nHueID", xnHueID)

        cmd.Connection.Open()
        Try
            If IsNew Then
                ' The insert returns the key of the row it just added.
                xPK_TeamType = cmd.ExecuteScalar()
            Else
                cmd.ExecuteNonQuery()
            End If
        Finally
            cmd.Connection.Close()
        End Try

        ' Mise à jour des accès 
        Dim sa As New CSphereAccount
        ' This runs only when IsNew is False at this point, after the write. Every GM is loaded
        ' and filtered in memory; each GM whose FK_TeamType equals this key gets SetAccountState
        ' with its login, its disabled flag, the third argument omitted and this group's
        ' InGameAccess.
        If Not IsNew Then
            For Each gm As CGM In CGM.GetGMs
                If gm.FK_TeamType = PK_TeamType Then
                    sa.SetAccountState(gm.Login, gm.IsDisabled, , InGameAccess)
                End If
            Next
        End If

        ' Reached only after the database write and the account updates succeed; an exception
        ' earlier skips it.
        ClearCacheAfterSave()
    End Sub

    ''' <summary>
    ''' Returned by GetDescriptions: ID is the description row's key, usable with RemoveDesc, and
    ''' Desc is its text.
    ''' </summary>
    Public Structure S_GMDescription
        Dim ID As Integer
        Dim Desc As String
    End Structure
End Class
