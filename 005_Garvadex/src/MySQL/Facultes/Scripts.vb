' Maps the facultes, facultes_grp and facclass MySQL tables onto objects that can be loaded,
' inserted or updated. Each method builds its own CBaseClass and uses its CnMySQL connection,
' opening it around a single command and closing it afterward. The exception is CFacultesValue,
' whose Save and Delete overloads can also take a connection the caller already holds. Loaders
' fill each object by writing its private fields straight from a DataRow or reader row, so the
' text conversions in the public setters are skipped and values come back as they are stored.
' CFacultes uses FacExist to decide whether Save issues UPDATE or INSERT.
Imports Garvadex.Scripts
Imports Ultima
Imports MySql.Data.MySqlClient

Namespace MySQL.Facultes
''' <summary>
''' One row of the facultes table. The x-prefixed fields hold values in the form written to the
''' table, and the Name and Desc properties convert that text on each read and write.
''' </summary>
Public Class CFacultes
    Const SQL_SELECT As String = "SELECT * FROM facultes"
    ''' <summary>
    ''' The caller supplies id, since it is bound from xID. `value` and `desc` are backquoted so
    ''' MySQL reads them as column names rather than keywords.
    ''' </summary>
    Const SQL_INSERT As String = "INSERT INTO facultes (id, name, advrate, `value`, groupid, maxlvl, maxscripted, `desc`) VALUES (?id, ?name, ?advrate, ?value, ?groupid, ?maxlvl, ?maxscripted, ?desc)"
    Const SQL_UPDATE As String = "UPDATE facultes SET name = ?name, advrate = ?advrate, `value` = ?value, groupid = ?groupid, maxlvl = ?maxlvl, maxscripted = ?maxscripted, `desc` = ?desc WHERE id = ?id"
    Private xID As Integer
    Private xName As String = ""
    Private xAdvRate As Single = 0
    Private xValue As Integer = 0
    Private xGroupId As Integer
    Private xMaxLvl As Integer = 0
    Private xMaxLvlScripted As Integer = 0
    Private xEnabled As Boolean = False
    Private xDesc As String = ""

    ''' <summary>
    ''' New objects start False, so their first Save inserts a row. GetFromDataRow sets it True, and
    ''' so does a Save that succeeds, so later saves update the row instead.
    ''' </summary>
    Public FacExist As Boolean = False
    Public Class CFacDesc
        Public Niveau As Integer
        Public Desc As String
    End Class
    Public Property ID() As Integer
        Get
            Return xID
        End Get
        Set(ByVal value As Integer)
            xID = value
        End Set
    End Property
    Public ReadOnly Property FullName() As String
        Get
            ' Joins the id and the converted name, e.g. ID 12 and Name "Forge" give "12 - Forge".
            Return ID & " - " & Name
        End Get
    End Property
    Public Property Name() As String
        Get
            ' xName is converted back on every read. The setter converts before storing, so xName
            ' always holds the form that Save writes to the table.
            Return CBaseClass.ASCII2Unicode(xName)
        End Get
        Set(ByVal value As String)
            xName = CBaseClass.UnicodeToSphereString(value)
        End Set
    End Property
    Public Property AdvRate() As Single
        Get
            Return xAdvRate
        End Get
        Set(ByVal value As Single)
            xAdvRate = value
        End Set
    End Property
    Public Property Value() As Integer
        Get
            Return xValue
        End Get
        Set(ByVal value As Integer)
            xValue = value
        End Set
    End Property
    Public Property GroupId() As Integer
        Get
            Return xGroupId
        End Get
        Set(ByVal value As Integer)
            xGroupId = value
        End Set
    End Property
    Public Property MaxLvl() As Integer
        Get
            Return xMaxLvl
        End Get
        Set(ByVal value As Integer)
            xMaxLvl = value
        End Set
    End Property
    Public Property MaxLvlScripted() As Integer
        Get
            Return xMaxLvlScripted
        End Get
        Set(ByVal value As Integer)
            xMaxLvlScripted = value
        End Set
    End Property
    Public Property Enabled() As Boolean
        Get
            Return xEnabled
        End Get
        Set(ByVal value As Boolean)
            xEnabled = value
        End Set
    End Property
    Public Property Desc() As String
        Get
            Return CBaseClass.ASCII2Unicode(xDesc)
        End Get
        Set(ByVal value As String)
            ' Appending "" turns a Nothing result into an empty string, so xDesc is not left as
            ' Nothing after a set.
            xDesc = CBaseClass.UnicodeToSphereString(value) & ""
        End Set
    End Property
    ''' <summary>
    ''' The Finally block closes the connection even when ExecuteNonQuery throws. FacExist is set
    ''' only after a successful execute, so a failed insert is attempted as an insert again on the
    ''' next Save.
    ''' </summary>
    Public Sub Save()
        Dim cbase As New CBaseClass
        Dim Cm As New MySqlCommand

        Cm.Connection = cbase.CnMySQL
        Cm.Connection.Open()
        Try
        ' Both branches bind the same eight parameters. In UPDATE, id is the WHERE key; in INSERT,
        ' it is a column value.
        If FacExist = True Then
            Cm.CommandText = SQL_UPDATE
            Cm.Parameters.AddWithValue("?id", xID)
            Cm.Parameters.AddWithValue("?name", xName)
            Cm.Parameters.AddWithValue("?advrate", xAdvRate)
            Cm.Parameters.AddWithValue("?value", xValue)
            Cm.Parameters.AddWithValue("?groupid", xGroupId)
            Cm.Parameters.AddWithValue("?maxlvl", xMaxLvl)
            Cm.Parameters.AddWithValue("?maxscripted", xMaxLvlScripted)
            Cm.Parameters.AddWithValue("?desc", xDesc)
        Else
            Cm.CommandText = SQL_INSERT
            Cm.Parameters.AddWithValue("?id", xID)
            Cm.Parameters.AddWithValue("?name", xName)
            Cm.Parameters.AddWithValue("?advrate", xAdvRate)
            Cm.Parameters.AddWithValue("?value", xValue)
            Cm.Parameters.AddWithValue("?groupid", xGroupId)
            Cm.Parameters.AddWithValue("?maxlvl", xMaxLvl)
            Cm.Parameters.AddWithValue("?maxscripted", xMaxLvlScripted)
            Cm.Parameters.AddWithValue("?desc", xDesc)
        End If
        Cm.ExecuteNonQuery()
        FacExist = True
        Finally
            Cm.Connection.Close()
        End Try
    End Sub
    Public Shared Sub Delete(ByVal facid As Integer)
    End Sub

    ''' <summary>
    ''' COUNT(*) comes back from ExecuteScalar as an object and is converted to Integer on
    ''' assignment. Any count above zero returns True.
    ''' </summary>
    Public Shared Function FacultesExist(ByVal facid As Integer) As Boolean
        Dim cbase As New CBaseClass
        Dim Cm As New MySqlCommand
        Dim num As Integer = 0
        Cm.CommandText = "SELECT COUNT(*) FROM facultes where id = ?id"
        Cm.Parameters.AddWithValue("?id", facid)
        Cm.Connection = cbase.CnMySQL
        Cm.Connection.Open()
        num = Cm.ExecuteScalar
        Cm.Connection.Close()
        If num > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Depends on the column order of SELECT *: id, name, advrate, value, groupid, maxlvl,
    ''' maxscripted, desc, then a ninth column read as Enabled. Passing Obj refills an existing
    ''' instance instead of creating one. A DBNull in any column makes its CInt/CStr/CSng/CBool
    ''' conversion throw.
    ''' </summary>
    Private Shared Function GetFromDataRow(ByVal r As DataRow, Optional ByVal Obj As CFacultes = Nothing) As CFacultes
        If Obj Is Nothing Then
            Obj = New CFacultes
        End If
        With Obj
            .xID = CInt(r(0))
            .xName = CStr(r(1))
            .xAdvRate = CSng(r(2))
            .xValue = CInt(r(3))
            .xGroupId = CInt(r(4))
            .xMaxLvl = CInt(r(5))
            .xMaxLvlScripted = CInt(r(6))
            .xDesc = CStr(r(7))
            .xEnabled = CBool(r(8))

            .FacExist = True
        End With
        Return Obj
    End Function
    ''' <summary>
    ''' Fill opens the adapter's connection if it is closed and closes it again afterward. Returns
    ''' Nothing when no row matches. If several rows match, each is converted and the last one is
    ''' returned.
    ''' </summary>
    Public Shared Function GetFaculte(ByVal ID As Integer) As CFacultes
        Dim cbase As New CBaseClass
        Dim pcolids As Integer = 0
        Dim Da As New MySqlDataAdapter("SELECT * FROM facultes WHERE ID = ?id", cbase.CnMySQL)
        Da.SelectCommand.Parameters.AddWithValue("?id", ID)
        Dim dt As New DataTable
        Dim f As CFacultes = Nothing
        Da.Fill(dt)

        For Each q As DataRow In dt.Rows
            f = GetFromDataRow(q)
        Next
        Return f
    End Function
    ''' <summary>
    ''' The array is sized from the row count and filled in Name order through the pcolids index.
    ''' With zero rows, f(0 To -1) is an empty array, not Nothing.
    ''' </summary>
    Public Shared Function GetFacultes() As CFacultes()
        Dim cbase As New CBaseClass
        Dim pcolids As Integer = 0
        Dim Da As New MySqlDataAdapter("SELECT * FROM facultes ORDER BY Name", cbase.CnMySQL)
        Dim dt As New DataTable
        Da.Fill(dt)
        Dim f(0 To dt.Rows.Count - 1) As CFacultes

        For Each q As DataRow In dt.Rows
            f(pcolids) = GetFromDataRow(q)
            pcolids += 1
        Next
        Return f
    End Function
End Class
''' <summary>
''' One row of facultes_grp. GroupID 0 marks a group that Save has not yet inserted.
''' </summary>
Public Class CFacultes_grp
    Private xgroupid As Integer
    Private xGroupName As String
    Public Property GroupID() As Integer
        Get
            Return xgroupid
        End Get
        Set(ByVal value As Integer)
            xgroupid = value
        End Set
    End Property
    Public Property GroupName() As String
        Get
            Return CBaseClass.ASCII2Unicode(xGroupName)
        End Get
        Set(ByVal value As String)
            xGroupName = CBaseClass.UnicodeToSphereString(value)
        End Set
    End Property
    Public Shared Function GetFacultes_Grp() As CFacultes_grp()
        ' A bound of -1 declares an empty array. Each row grows it by one because ReDim sets the
        ' upper bound to the current Length: with 2 elements the bounds become 0..2, and the new
        ' object goes at index 2.
        Dim ListObj(-1) As CFacultes_grp
        Dim Obj As CFacultes_grp
        Dim cbase As New CBaseClass
        Dim Cm As New MySqlCommand
        Dim r As MySqlDataReader
        Cm.CommandText = "SELECT * FROM facultes_grp"
        Cm.Connection = cbase.CnMySQL
        Cm.Connection.Open()
        r = Cm.ExecuteReader
        Do While r.Read
            Obj = New CFacultes_grp
            ' Columns are read by position, groupid and then groupname, with implicit conversion.
            ' The raw name goes into the field without passing through the GroupName setter.
            Obj.xgroupid = r(0)
            Obj.xGroupName = r(1)
            '---------------
            ReDim Preserve ListObj(ListObj.Length + 0)
            ListObj(UBound(ListObj)) = Obj
        Loop
        Cm.Connection.Close()
        Return ListObj
    End Function
    ''' <summary>
    ''' GroupID 0 means insert and then take the generated id. Any other value updates the row that
    ''' has that groupid.
    ''' </summary>
    Public Sub Save()
        Dim cbase As New CBaseClass
        Dim Cm As New MySqlCommand
        Cm.Connection = cbase.CnMySQL
        Cm.Connection.Open()
        If GroupID = 0 Then 'Insert
            Cm.CommandText = "INSERT INTO facultes_grp (groupname) VALUES (?groupname)"
            Cm.Parameters.AddWithValue("?groupname", xGroupName)
            Cm.ExecuteNonQuery()
            ' The LAST_INSERT_ID query takes no parameters, so the insert's parameter is cleared
            ' before the command is reused.
            Cm.Parameters.Clear()
            ' GroupID is then taken as the id generated by this insert on this connection.
            Cm.CommandText = "SELECT LAST_INSERT_ID()"
            GroupID = Cm.ExecuteScalar
        Else 'Update
            Cm.CommandText = "UPDATE facultes_grp SET groupname = ?groupname WHERE groupid = ?groupid"
            Cm.Parameters.AddWithValue("?groupname", xGroupName)
            Cm.Parameters.AddWithValue("?groupid", GroupID)
            Cm.ExecuteNonQuery()
        End If
        Cm.ExecuteNonQuery()
        Cm.Connection.Close()
    End Sub
    ''' <summary>
    ''' Removes the group row with this groupid. An id that matches no row affects zero rows and
    ''' raises no error.
    ''' </summary>
    Public Shared Sub Delete(ByVal groupid As Integer)
        Dim cbase As New CBaseClass
        Dim Cm As New MySqlCommand
        Cm.Connection = cbase.CnMySQL
        Cm.Connection.Open()
        Cm.CommandText = "DELETE FROM facultes_grp WHERE groupid = ?groupid"
        Cm.Parameters.AddWithValue("?groupid", groupid)
        Cm.ExecuteNonQuery()
        Cm.Connection.Close()
    End Sub
End Class
''' <summary>
''' One facclass row that links a faculte (facid) to a class (classid) with a level (lvl). Changes
''' are tracked through the base class's xIsSaved flag.
''' </summary>
Public Class CFacultesValue
    Inherits CBaseObj
    '------------------------------------------------
    Const SQL_SELECT As String = "SELECT facid, classid, lvl FROM facclass WHERE classid = ?classid"
    Const SQL_INSERT As String = "INSERT INTO facclass (facid, classid, lvl) VALUES (?facid, ?classid, ?lvl)"
    Const SQL_UPDATE As String = "UPDATE facclass SET lvl = ?lvl WHERE classid = ?ClassID and facid = ?facid"
    Const SQL_DELETE As String = "DELETE FROM facclass WHERE classid = ?ClassID and facid = ?facid"
    '------------------------------------------------
    Private xFacNiveau As Integer = 0
    Private xclassid As Integer = 0
    Private xFacultesID As Integer = 0
    '--------------------------------------
    Public Property FacNiveau() As Integer
        Get
            Return xFacNiveau
        End Get
        Set(ByVal value As Integer)
            ' xIsSaved is cleared only when the value actually changes, so assigning the current
            ' value leaves the saved state alone.
            If value <> xFacNiveau Then
                xFacNiveau = value
                xIsSaved = False
            End If
        End Set
    End Property
    Public Property classid() As Integer
        Get
            Return xclassid
        End Get
        Set(ByVal value As Integer)
            If value <> xclassid Then
                xclassid = value
                xIsSaved = False
            End If
        End Set
    End Property
    Public Property FacultesID() As Integer
        Get
            Return xFacultesID
        End Get
        Set(ByVal value As Integer)
            If value <> xFacultesID Then
                xFacultesID = value
                xIsSaved = False
            End If
        End Set
    End Property
    '--------------------------------------
    Public Shared Function GetFacultesValues(ByVal classuid As Integer) As CFacultesValue()
        Dim cbase As New CBaseClass
        Dim Da As MySqlDataAdapter
        Dim dt As New DataTable
        Dim pcolids As Integer = 0
        Da = New MySqlDataAdapter(SQL_SELECT, cbase.CnMySQL)
        Da.SelectCommand.Parameters.Add("?classid", MySqlDbType.Int32).Value = classuid
        Da.Fill(dt)
        Dim f(0 To dt.Rows.Count - 1) As CFacultesValue

        For Each q As DataRow In dt.Rows
            f(pcolids) = GetFromDataRow(q)
            pcolids += 1
        Next
        Return f
    End Function
    ''' <summary>
    ''' Column order facid, classid, lvl matches SQL_SELECT. Writing the fields directly bypasses
    ''' the setters, so loading does not clear xIsSaved. ClearCacheAfterSave is then called on the
    ''' base object.
    ''' </summary>
    Private Shared Function GetFromDataRow(ByVal r As DataRow, Optional ByVal Obj As CFacultesValue = Nothing) As CFacultesValue
        If Obj Is Nothing Then
            Obj = New CFacultesValue
        End If
        With Obj
            .xFacultesID = CInt(r(0))
            .xclassid = CInt(r(1))
            .xFacNiveau = CInt(r(2))
            .ClearCacheAfterSave()
        End With
        Return Obj
    End Function
    '--------------------------------------
    Public Overrides Sub Delete(ByVal clogin As String)
        Dim cbase As New CBaseClass
        Delete(cbase.CnMySQL)
    End Sub
    ''' <summary>
    ''' NeedClose is True when the caller's connection was already open. Only a connection opened by
    ''' this method is closed at the end, so a caller can run several deletes and saves on one open
    ''' connection. For example, a closed Cn is opened, used for the delete and closed again.
    ''' </summary>
    Public Overloads Sub Delete(ByVal Cn As MySqlConnection)
        Dim Cm As New MySqlCommand
        Cm.Connection = Cn
        Dim NeedClose As Boolean
        If Cm.Connection.State = ConnectionState.Open Then
            NeedClose = True
        Else
            NeedClose = False
            Cm.Connection.Open()
        End If
        '---------------------------------------------------------------
        Cm.CommandText = SQL_DELETE
        '---------------------------------------------------------------
        Cm.Parameters.AddWithValue("?classid", classid)
        Cm.Parameters.AddWithValue("?facid", FacultesID)
        Cm.ExecuteNonQuery()

        '---------------------------------------------------------------
        If Not NeedClose Then
            Cm.Connection.Close()
        End If
    End Sub
    ''' <summary>
    ''' clogin is not used here. The save runs on a fresh connection from CBaseClass.
    ''' </summary>
    Public Overrides Sub Save(ByVal clogin As String)
        Dim cbase As New CBaseClass
        Save(cbase.CnMySQL)
    End Sub
    ''' <summary>
    ''' IsNew, from the base class, selects INSERT or UPDATE. The update finds its row by the
    ''' classid and facid pair and changes only lvl. The connection is handled the same way as in
    ''' Delete(Cn).
    ''' </summary>
    Public Overloads Sub Save(ByVal Cn As MySqlConnection)
        Dim Cm As New MySqlCommand
        Cm.Connection = Cn
        Dim NeedClose As Boolean
        If Cm.Connection.State = ConnectionState.Open Then
            NeedClose = True
        Else
            NeedClose = False
            Cm.Connection.Open()
        End If
        '---------------------------------------------------------------
        If IsNew Then
            Cm.CommandText = SQL_INSERT
        Else
            Cm.CommandText = SQL_UPDATE
        End If
        '---------------------------------------------------------------
        Cm.Parameters.Add("?facid", MySqlDbType.Int32)
        Cm.Parameters.Add("?classid", MySqlDbType.Int32)
        Cm.Parameters.Add("?lvl", MySqlDbType.Int32)

        Cm.Parameters("?facid").Value = FacultesID
        Cm.Parameters("?classid").Value = classid
        Cm.Parameters("?lvl").Value = FacNiveau

        Cm.ExecuteNonQuery()
        '---------------------------------------------------------------
        If Not NeedClose Then
            Cm.Connection.Close()
        End If
    End Sub
End Class
End Namespace
