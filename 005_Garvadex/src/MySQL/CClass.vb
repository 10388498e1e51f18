' Maps the character classes in the MySQL `classes` table to a tree of CClass objects. Each class
' holds its skill values from `skillclass` as CClass_Skill rows and its feats as
' Facultes.CFacultesValue rows. GetClasses loads every row and links each class to its parent and
' subclasses, while skill and feat arrays load only on first access and are then edited in memory.
' Changes to armour level, skills and feats are pushed down to subclasses that hold a lower value.
' Save writes the class row and then only the changed skill and feat rows, and drops both caches
' so the next access rereads them; CSkill loads the skill list and parses key/value text lines.
Imports MySql.Data.MySqlClient
Namespace MySQL
''' <summary>
''' Parent and SubClasses are linked only by GetClasses and AddSubClass, so a class loaded through
''' GetClass stands alone and inherits nothing.
''' </summary>
Public Class CClass
    Inherits CBaseObj

    ''' <summary>
    ''' The loaders read these columns by position 0 to 4, so this column order must stay in step
    ''' with them.
    ''' </summary>
    Private Const SQL_SELECT As String = "SELECT classuid, name, parentuid, `desc`, ArmorLvl FROM classes"
    ''' <summary>
    ''' parentuid is not in this update, so Save never moves a class to another place in the tree.
    ''' </summary>
    Private Const SQL_UPDATE As String = "UPDATE classes SET name = ?name, `desc` = ?desc, ArmorLvl = ?ArmorLvl, countParent = ?countParent WHERE classuid = ?classuid"
    Private Const SQL_DELETE As String = ""

    Private xclassuid As Integer
    Private xname As String
    Private xDesc As String
    Private xArmorLvl As Integer

    ''' <summary>
    ''' Lazy caches where Nothing means not loaded yet. The Facultes and SkillValues properties fill
    ''' them from the database on first read, and Save resets them to Nothing after writing.
    ''' </summary>
    Private xFacultes As Facultes.CFacultesValue() = Nothing
    Private xSkillValues As CClass_Skill() = Nothing

    ''' <summary>
    ''' A ParentUID of 0 marks a root class, and CountParent treats any value above zero as having a
    ''' parent.
    ''' </summary>
    Private xparentuid As Integer = 0
    Private xParent As CClass = Nothing

    Private xConnection As MySqlConnection

    ''' <summary>
    ''' Holds the direct children, filled through AddSubClass. The cascading setters walk only this
    ''' array, so changes reach only children that were linked.
    ''' </summary>
    Public SubClasses As CClass() = {}

    Public ReadOnly Property ClassUID As Integer
        Get
            Return xclassuid
        End Get
    End Property

    Public Property Name As String
        Get
            Return CBaseClass.ASCII2Unicode(xname)
        End Get
        Set(ByVal value As String)
            ' The comparison is done on the stored form, so assigning a value that converts to the
            ' current one does not mark the class unsaved.
            Dim tmp As String = CBaseClass.UnicodeToSphereString(value)
            If tmp <> xname Then
                xname = tmp
                xIsSaved = False
            End If
        End Set
    End Property

    Public Property Desc As String
        Get
            Return CBaseClass.ASCII2Unicode(xDesc)
        End Get
        Set(ByVal value As String)
            Dim tmp As String = CBaseClass.UnicodeToSphereString(value)
            If tmp <> xDesc Then
                xDesc = tmp
                xIsSaved = False
            End If
        End Set
    End Property

    Public Property ArmorLvl As Integer
        Get
            Return xArmorLvl
        End Get
        Set(ByVal value As Integer)
            ' Subclasses are only raised, never lowered, and each raised subclass cascades the
            ' same way to its own children. For example, moving a parent from 2 to 4 raises a
            ' child at 3 to 4 but leaves a child at 5 alone.
            If xArmorLvl <> value Then
                xArmorLvl = value

                For Each c As CClass In SubClasses
                    If c.ArmorLvl < xArmorLvl Then c.ArmorLvl = xArmorLvl
                Next
                xIsSaved = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gives the effective value: the class's own entry wins even when it is 0, and otherwise the
    ''' lookup walks up through Parent and ends with 0 at the root. A grandchild with no entry for a
    ''' skill returns its grandparent's value when only that ancestor has one.
    ''' </summary>
    Default Public ReadOnly Property GetSkillValue(skillid As Integer) As Integer
        Get
            For Each sk As CClass_Skill In SkillValues
                If sk.skilluid = skillid Then Return sk.skillvalue
            Next
            If Parent Is Nothing = True Then Return 0
            Return Parent.GetSkillValue(skillid)
        End Get
    End Property

    Public ReadOnly Property Facultes As Facultes.CFacultesValue()
        Get
            ' The Global path is needed to reach the Facultes namespace, because inside this class
            ' the bare name Facultes means this property.
            If xFacultes Is Nothing = True Then xFacultes = Global.Garvadex.MySQL.Facultes.CFacultesValue.GetFacultesValues(ClassUID)
            Return xFacultes
        End Get
    End Property

    Public ReadOnly Property SkillValues As CClass_Skill()
        Get
            If xSkillValues Is Nothing = True Then xSkillValues = CClass_Skill.GetSkills(ClassUID)
            Return xSkillValues
        End Get
    End Property

    Public Sub SetFaculte(facid As Integer, niveau As Integer)
        ' A positive level only raises an existing feat, never lowers it, and raising an entry
        ' that was marked for deletion revives it. A feat that is not found is appended through
        ' AddFac.
        If niveau > 0 Then
            Dim ok As Boolean = False
            For Each f As Facultes.CFacultesValue In Facultes
                If f.FacultesID = facid Then
                    If f.FacNiveau < niveau Then
                        f.FacNiveau = niveau
                        f.ToDelete = False
                        xIsSaved = False
                    End If
                    ok = True
                End If
            Next
            If ok = False Then
                Dim nf As New Facultes.CFacultesValue
                nf.FacultesID = facid
                nf.FacNiveau = niveau
                AddFac(nf)
            End If
        Else
            ' A level of zero or below removes the feat, and the array is rebuilt rather than
            ' shrunk in place.
            Dim newfac As New List(Of Facultes.CFacultesValue)
            For Each f As Facultes.CFacultesValue In Facultes
                ' While rebuilding the list, this also drops any other entry whose level is zero
                ' or below. The removed feat stays, at level zero and marked, so Save deletes its row.
                If f.FacultesID = facid Then f.FacNiveau = 0 : f.ToDelete = True
                If f.FacNiveau > 0 Or f.ToDelete Then newfac.Add(f)
            Next
            xFacultes = newfac.ToArray()
            xIsSaved = False
        End If
        ' Subclasses get the same call. A positive level raises their feat only if it is lower, so
        ' a child at 5 keeps 5 when the parent sets 3, while a removal cascades to every
        ' descendant.
        For Each c As CClass In SubClasses
            c.SetFaculte(facid, niveau)
        Next
    End Sub

    Public Sub AddFac(Fac As Facultes.CFacultesValue)
        ' Reading Facultes first loads the cache, so the array grows by one slot over the loaded
        ' length even when nothing was cached before the call.
        ReDim Preserve xFacultes(Facultes.Length)
        xFacultes(UBound(xFacultes)) = Fac
        xIsSaved = False
    End Sub

    ''' <summary>
    ''' Returns this class's own level only, without looking at Parent. A feat that is absent or
    ''' marked for removal gives 0.
    ''' </summary>
    Public Function GetFacultes(facid As Integer) As Integer
        For Each f As Facultes.CFacultesValue In Facultes
            If f.FacultesID = facid Then Return f.FacNiveau
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Sums the effective values, inherited ones included, of the given skills; an empty array
    ''' gives 0.
    ''' </summary>
    Public ReadOnly Property GetTotalSkill(skills As CSkill()) As Integer
        Get
            Dim total As Integer = 0
            For Each sk As CSkill In skills
                total += Me.GetSkillValue(sk.ID)
            Next
            Return total
        End Get
    End Property

    ''' <summary>
    ''' Sets this class's own value exactly, including lowering it, but creates a new entry only for
    ''' a positive value. Setting zero on a skill the class lacks adds nothing.
    ''' </summary>
    Public Sub SetSkillValue(skillid As Integer, value As Integer)
        Dim ok As Boolean = False
        For Each sk As CClass_Skill In SkillValues
            If sk.skilluid = skillid Then
                If sk.skillvalue <> value Then
                    sk.skillvalue = value
                    xIsSaved = False
                End If
                ok = True
                Exit For
            End If
        Next
        If ok = False And value > 0 Then
            Dim newsk As New CClass_Skill
            newsk.skilluid = skillid
            newsk.skillvalue = value

            ' SkillValues was read in the loop above, so xSkillValues is already loaded here.
            ReDim Preserve xSkillValues(xSkillValues.Length)
            xSkillValues(UBound(xSkillValues)) = newsk
            xIsSaved = False
        End If
        ' Children are compared by effective value. A child without its own entry already inherits
        ' the value just set, so nothing is added to it, and only a child whose own entry is lower
        ' gets raised: with the parent set to 800, a child with its own 600 becomes 800.
        For Each c As CClass In SubClasses
            If c.GetSkillValue(skillid) < value Then c.SetSkillValue(skillid, value)
        Next
    End Sub

    ''' <summary>
    ''' Removes the whole subtree. Descendants found in a fresh GetClasses load are deleted first,
    ''' depth first, then this class's skill rows, its feat rows and finally its own row.
    ''' </summary>
    Public Overrides Sub Delete(clogin As String)
        Dim com As New MySqlCommand
        com.Connection = Me.Connection
        Dim tabClasses As CClass() = GetClasses()
        For Each th As CClass In tabClasses
            If th.ParentUID = ClassUID Then
                th.Delete(clogin)
            End If
        Next
        Dim ok As Boolean
        ' The connection is opened only if it was closed, and closed at the end only in that case,
        ' so a caller's open connection stays open; the other methods here follow the same
        ' pattern.
        If com.Connection.State = ConnectionState.Open Then
            ok = True
        Else
            ok = False
            com.Connection.Open()
        End If

        ' ClassUID is an Integer, so the concatenation puts a plain number into the SQL text.
        com.CommandText = "DELETE FROM skillclass WHERE classuid = " & Me.ClassUID
        com.ExecuteNonQuery()

        com.CommandText = "DELETE FROM facclass WHERE classid = " & Me.ClassUID
        com.ExecuteNonQuery()

        com.CommandText = "DELETE FROM classes WHERE classuid = ?classuid"
        com.Parameters.AddWithValue("?classuid", xclassuid)
        com.ExecuteNonQuery()

        If ok = False Then
            com.Connection.Close()
        End If
    End Sub

    ''' <summary>
    ''' Opens the stored connection if needed, delegates the work, and then restores the closed
    ''' state.
    ''' </summary>
    Public Overrides Sub Save(clogin As String)
        Dim ok As Boolean
        If Connection.State = ConnectionState.Open Then
            ok = True
        Else
            ok = False
            Connection.Open()
        End If
        Save(clogin, Connection)
        If ok = False Then Connection.Close()
    End Sub

    ''' <summary>
    ''' From here on Cn becomes this object's connection. Only entries not yet saved are touched:
    ''' those marked ToDelete are deleted, and the rest get this class's id before saving, so
    ''' entries built in memory for a new class are written under it.
    ''' </summary>
    Public Overloads Sub Save(clogin As String, Cn As MySqlConnection)

        xConnection = Cn

        Dim com As New MySqlCommand
        com.Connection = Connection
        com.CommandText = SQL_UPDATE
        com.Parameters.AddWithValue("?name", xname)
        com.Parameters.AddWithValue("?classuid", xclassuid)
        com.Parameters.AddWithValue("?desc", xDesc)
        com.Parameters.AddWithValue("?ArmorLvl", xArmorLvl)
        ' CountParent needs Parent to be linked whenever ParentUID is above zero.
        com.Parameters.AddWithValue("?countParent", CountParent)
        com.ExecuteNonQuery()

        If xSkillValues Is Nothing = False Then
            For Each sk As CClass_Skill In xSkillValues
                If sk.IsSaved = False Then
                    If sk.ToDelete = True Then
                        sk.Delete(Cn)
                    Else
                        sk.classuid = ClassUID
                        sk.Save(Cn)
                    End If
                End If
            Next
            ' Dropping the cache makes the next read reload from skillclass, so deleted entries
            ' disappear and the array matches the table again.
            xSkillValues = Nothing
        End If

        If xFacultes Is Nothing = False Then
            For Each f As Facultes.CFacultesValue In Facultes
                If f.IsSaved = False Then
                    If f.ToDelete = True Then
                        f.Delete(Cn)
                    Else
                        f.classid = ClassUID
                        f.Save(Cn)
                    End If

                End If
            Next
            ' Feats follow the same rule and are reloaded from the database on next access.
            xFacultes = Nothing
        End If
    End Sub

    Public Property ParentUID As Integer
        Get
            Return xparentuid
        End Get
        Set(ByVal value As Integer)
            xparentuid = value
        End Set
    End Property

    Public ReadOnly Property Parent As CClass
        Get
            Return xParent
        End Get
    End Property

    ''' <summary>
    ''' Pushes this class's own feats and skills into each direct child where the child's value is
    ''' lower, then repeats from that child. Inherited skill values are not pushed, because they
    ''' already reach the child through the parent lookup in GetSkillValue.
    ''' </summary>
    Public Sub FixClass()
        For Each c As CClass In SubClasses
            For Each f As Facultes.CFacultesValue In Facultes
                If c.GetFacultes(f.FacultesID) < f.FacNiveau Then c.SetFaculte(f.FacultesID, f.FacNiveau)
            Next
            For Each sk As CClass_Skill In SkillValues
                If c.GetSkillValue(sk.skilluid) < sk.skillvalue Then c.SetSkillValue(sk.skilluid, sk.skillvalue)
            Next
            c.FixClass()
        Next
    End Sub

    ''' <summary>
    ''' Inserts a child row under this class with the same armour level, builds its object and links
    ''' it both ways. It then copies this class's own skills and feats into the child in memory, and
    ''' none of the copies is written until the new class is saved.
    ''' </summary>
    Public Function AddSubClass(newname As String) As CClass
        Dim com As New MySqlCommand
        com.Connection = Connection
        Dim ok As Boolean
        If com.Connection.State = ConnectionState.Open Then
            ok = True
        Else
            ok = False
            com.Connection.Open()
        End If
        Dim ret As New CClass(com.Connection)
        ' The parent id and armour level are Integers joined into the text, and only the name goes
        ' through a parameter.
        com.CommandText = "INSERT INTO classes (name, parentuid, armorlvl) VALUES (?name, " & ClassUID & ", " & ArmorLvl & ")"
        com.Parameters.AddWithValue("?name", newname)
        com.ExecuteNonQuery()
        ' The new id is read back as the id generated by this insert on this connection.
        com.CommandText = "SELECT LAST_INSERT_ID()"
        ret.xclassuid = com.ExecuteScalar()
        ' This goes through the setter, so the name is stored in its converted form.
        ret.Name = newname
        ' Parent and armour level are those of the new row; the parent is set before copying so
        ' CountParent works when the new class is saved.
        ret.xparentuid = ClassUID
        ret.xArmorLvl = ArmorLvl
        ret.xParent = Me
        AddSubClass(ret)

        ' Only positive skill values create entries on the new class.
        For Each sk As CClass_Skill In SkillValues
            ret.SetSkillValue(sk.skilluid, sk.skillvalue)
        Next

        For Each f As Facultes.CFacultesValue In Facultes
            ret.SetFaculte(f.FacultesID, f.FacNiveau)
        Next

        If ok = False Then
            com.Connection.Close()
        End If
        ' Marks the new class unsaved so that its copied state counts as changed.
        ret.xIsSaved = False
        Return ret
    End Function

    Public ReadOnly Property Connection As MySqlConnection
        Get
            Return xConnection
        End Get
    End Property

    Public Sub New(Cn As MySqlConnection)
        xConnection = Cn
    End Sub

    ''' <summary>
    ''' Gives the depth in the tree: a root gives 0, its child 1 and a grandchild 2. Each level
    ''' reads Parent, so the whole chain up to the root must be linked.
    ''' </summary>
    Public ReadOnly Property CountParent As Integer
        Get
            Dim count As Integer = 0
            If ParentUID > 0 Then
                count = Parent.CountParent + 1
            End If
            Return count
        End Get
    End Property

    ''' <summary>
    ''' Loads one class on a fresh connection, which the returned object keeps for later saves, and
    ''' returns Nothing when no row matches. Parent and SubClasses are left unlinked.
    ''' </summary>
    Public Shared Function GetClass(classid As Integer) As CClass
        Dim ret As CClass = Nothing
        Dim dbase As New CBaseClass
        Dim com As New MySqlCommand
        com.Connection = dbase.CnMySQL
        com.CommandText = SQL_SELECT & " WHERE classuid = ?classuid"
        com.Parameters.AddWithValue("?classuid", classid)
        com.Connection.Open()
        Dim rd As MySqlDataReader = com.ExecuteReader()
        While rd.Read()
            ret = New CClass(com.Connection)
            ret.xclassuid = rd(0)
            ret.xname = rd(1)
            ret.xparentuid = rd(2)
            ' Appending an empty string turns a NULL desc into an empty string.
            ret.xDesc = rd(3) & ""
            ret.xArmorLvl = rd(4)
            ret.ClearCacheAfterSave()
        End While
        rd.Close()
        com.Connection.Close()
        Return ret
    End Function

    ''' <summary>
    ''' Loads every class on one fresh connection that all returned objects share, then links the
    ''' tree with two passes over all pairs. Each call builds new objects, so two loads never share
    ''' nodes.
    ''' </summary>
    Public Shared Function GetClasses() As CClass()
        Dim ret As CClass() = {}
        Dim dbase As New CBaseClass
        Dim com As New MySqlCommand
        com.Connection = dbase.CnMySQL
        com.CommandText = SQL_SELECT
        com.Connection.Open()
        Dim rd As MySqlDataReader = com.ExecuteReader()
        While rd.Read()
            Dim c As New CClass(com.Connection)
            c.xclassuid = rd(0)
            c.xname = rd(1)
            c.xparentuid = rd(2)
            c.xDesc = rd(3) & ""
            c.xArmorLvl = rd(4)
            c.ClearCacheAfterSave()

            ReDim Preserve ret(ret.Length)
            ret(UBound(ret)) = c
        End While
        rd.Close()
        com.Connection.Close()

        ' Each class takes as Parent the row whose id equals its ParentUID. A root with ParentUID
        ' 0 keeps no parent unless some row has id 0.
        For cnt As Integer = 0 To ret.Length - 1
            For i As Integer = 0 To ret.Length - 1
                If ret(i).ClassUID = ret(cnt).ParentUID Then
                    Debug.Print("GetClasses::" & ret(i).Name & " is parent of " & ret(cnt).Name)
                    ret(cnt).xParent = ret(i)
                End If
            Next
        Next

        ' The second pass fills each class's SubClasses in the order the rows were read, so
        ' together with the first pass the tree is linked in both directions.
        For Each main As CClass In ret
            For Each c As CClass In ret
                If c.ParentUID = main.ClassUID Then
                    main.AddSubClass(c)
                End If
            Next
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Appends without checking for duplicates and does not set the child's Parent.
    ''' </summary>
    Public Sub AddSubClass(c As CClass)
        ReDim Preserve SubClasses(SubClasses.Length)
        SubClasses(UBound(SubClasses)) = c
    End Sub
End Class

''' <summary>
''' One skillclass row, holding a value for one skill in one class. The setters mark the row unsaved
''' only when a value actually changes, and CClass.Save checks that flag before writing.
''' </summary>
Public Class CClass_Skill
    Inherits CBaseObj

    Private Const SQL_UPDATE As String = "UPDATE skillclass SET value = ?value WHERE classuid = ?classuid and skilluid = ?skilluid"
    Private Const SQL_INSERT As String = "INSERT INTO skillclass (skilluid, value, classuid) VALUES (?skilluid, ?value, ?classuid)"
    Private Const SQL_DELETE As String = "DELETE FROM skillclass WHERE classuid = ?ClassUID and skilluid = ?skilluid"
    Private Const SQL_SELECT As String = "SELECT classuid, skilluid, value FROM skillclass WHERE classuid = ?ClassUID"

    Dim xclassuid As Integer = 0
    Dim xskilluid As Integer = 0
    Dim xskillvalue As Integer = 0


    Public Property classuid As Integer
        Get
            Return xclassuid
        End Get
        Set(ByVal value As Integer)
            If xclassuid <> value Then
                xclassuid = value
                xIsSaved = False
            End If
        End Set
    End Property

    Public Property skilluid As Integer
        Get
            Return xskilluid
        End Get
        Set(ByVal value As Integer)
            If value <> xskilluid Then
                xskilluid = value
                xIsSaved = False
            End If
        End Set
    End Property

    Public Property skillvalue As Integer
        Get
            Return xskillvalue
        End Get
        Set(ByVal value As Integer)
            If value <> xskillvalue Then
                xskillvalue = value
                xIsSaved = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads all of the class's rows into a table first so that the array can be sized exactly.
    ''' </summary>
    Public Shared Function GetSkills(classuid As Integer) As CClass_Skill()
        Dim db As New CBaseClass
        Dim count As Integer = 0
        Dim dt As New DataTable
        Dim da As New MySqlDataAdapter(SQL_SELECT, db.CnMySQL)
        da.SelectCommand.Parameters.Add("?classuid", MySqlDbType.Int32).Value = classuid
        da.Fill(dt)

        ' With zero rows the upper bound is -1, which gives an empty array rather than Nothing.
        Dim ret(dt.Rows.Count - 1) As CClass_Skill
        For Each r As DataRow In dt.Rows
            ret(count) = GetFromDataRow(r)
            count += 1
        Next

        Return ret
    End Function

    ''' <summary>
    ''' Sets the fields directly, bypassing the setters, so that loading does not flag the entry as
    ''' changed.
    ''' </summary>
    Private Shared Function GetFromDataRow(r As DataRow, Optional ByVal Obj As CClass_Skill = Nothing) As CClass_Skill
        If Obj Is Nothing Then Obj = New CClass_Skill
        With Obj
            .xclassuid = r(0)
            .xskilluid = r(1)
            .xskillvalue = r(2)
            .ClearCacheAfterSave()
        End With
        Return Obj
    End Function

    ''' <summary>
    ''' Uses a fresh connection of its own.
    ''' </summary>
    Public Overrides Sub Delete(clogin As String)
        Dim db As New CBaseClass
        Delete(db.CnMySQL)
    End Sub

    ''' <summary>
    ''' Deletes by the classuid and skilluid pair, so both must already be set.
    ''' </summary>
    Public Overloads Sub Delete(Cn As MySqlConnection)
        Dim com As New MySqlCommand
        com.Connection = Cn
        Dim ok As Boolean
        If com.Connection.State = ConnectionState.Open Then
            ok = True
        Else
            ok = False
            com.Connection.Open()
        End If

        com.CommandText = SQL_DELETE
        com.Parameters.AddWithValue("?classuid", xclassuid)
        com.Parameters.AddWithValue("?skilluid", xskilluid)
        com.ExecuteNonQuery()

        If ok = False Then
            com.Connection.Close()
        End If

    End Sub

    ''' <summary>
    ''' Uses a fresh connection of its own.
    ''' </summary>
    Public Overrides Sub Save(clogin As String)
        Dim db As New CBaseClass
        Save(db.CnMySQL)
    End Sub

    Public Overloads Sub Save(Cn As MySqlConnection)
        Dim com As New MySqlCommand
        com.Connection = Cn
        Dim ok As Boolean
        If com.Connection.State = ConnectionState.Open Then
            ok = True
        Else
            ok = False
            com.Connection.Open()
        End If

        ' IsNew chooses between INSERT and UPDATE. Both statements use the same three parameters,
        ' so one parameter set serves either.
        If IsNew = True Then
            com.CommandText = SQL_INSERT
        Else
            com.CommandText = SQL_UPDATE
        End If
        com.Parameters.Add("?skilluid", MySqlDbType.Int32)
        com.Parameters.Add("?value", MySqlDbType.Int32)
        com.Parameters.Add("?classuid", MySqlDbType.Int32)

        com.Parameters("?skilluid").Value = skilluid
        com.Parameters("?value").Value = skillvalue
        com.Parameters("?classuid").Value = classuid

        com.ExecuteNonQuery()

        If ok = False Then
            com.Connection.Close()
        End If
    End Sub

End Class

''' <summary>
''' Holds skill definitions from the Skill table, plus helpers for text lines of the form key =
''' value that may carry // comments.
''' </summary>
Public Class CSkill

    ''' <summary>
    ''' A fixed list of skill names, kept apart from the rows that GetSkills reads.
    ''' </summary>
    Public Shared SkillsName As String() = {"Alchemy", "Anatomy", "AnimalLore", "ItemID",
                        "ArmsLore", "Parrying", "Begging", "Blacksmithing", "Bowcraft",
                        "Peacemaking", "Camping", "Carpentry", "Cartography", "Cooking",
                         "DetectingHidden", "Enticement", "EvaluatingIntel", "Healing",
                         "Fishing", "Forensics", "Herding", "Hiding", "Provocation", "Inscription",
                         "LockPicking", "Magery", "MagicResistance", "Tactics", "Snooping",
                         "Musicianship", "Poisoning", "Archery", "SpiritSpeak", "Stealing",
                         "Tailoring", "Taming", "TasteID", "Tinkering", "Tracking", "Veterinary",
                         "Swordsmanship", "Macefighting", "Fencing", "Wrestling", "Lumberjacking",
                         "Mining", "Meditation", "Stealth", "RemoveTrap", "Necromancy"}

    Private xID As Integer
    Private xDefname As String
    Private xKey As String
    Private xTitle As String

    ''' <summary>
    ''' Reads every Skill row on a fresh connection into read-only objects. Nothing is cached, so
    ''' each call queries again.
    ''' </summary>
    Public Shared Function GetSkills() As CSkill()
        Dim ret As CSkill() = {}
        Dim dbase As New CBaseClass
        Dim com As New MySqlCommand
        com.Connection = dbase.CnMySQL
        com.Connection.Open()

        com.CommandText = "SELECT `id`, `key`, `title`, `defname` FROM Skill"

        Dim rd As MySqlDataReader = com.ExecuteReader
        While rd.Read
            Dim c As New CSkill
            c.xID = rd(0)
            c.xKey = rd(1)
            c.xTitle = rd(2)
            c.xDefname = rd(3)
            ReDim Preserve ret(ret.Length)
            ret(UBound(ret)) = c
        End While
        rd.Close()
        com.Connection.Close()
        Return ret
    End Function

    Public ReadOnly Property ID As Integer
        Get
            Return xID
        End Get
    End Property

    Public ReadOnly Property Defname As String
        Get
            Return xDefname
        End Get
    End Property

    Public ReadOnly Property Key As String
        Get
            Return xKey
        End Get
    End Property

    Public ReadOnly Property Title As String
        Get
            Return xTitle
        End Get
    End Property

    ''' <summary>
    ''' Returns the text before the first space, equals sign or tab: "Magery=50" gives "Magery", and
    ''' a line that starts with a separator gives an empty string.
    ''' </summary>
    Public Shared Function FirstPart(Str As String) As String

        Dim sep As Char() = {" ", "=", vbTab}
        Dim tab As String() = Str.Split(sep)
        If tab.Length > 0 Then Return tab(0)
        Return Str

    End Function

    ''' <summary>
    ''' Cuts the line at the first //, so "Magery=50 // note" gives "Magery=50 ". InStr returns 0
    ''' when // is absent, which counts as False.
    ''' </summary>
    Public Shared Function RemoveComments(line As String) As String
        If InStr(line, "//") Then
            line = Left(line, line.IndexOf("//"))
        End If
        Return line
    End Function

    ''' <summary>
    ''' Assumes Word occurs in the line, and the match ignores case. With Word "key", the line "
    ''' Key = Magery // x" is trimmed and loses its comment, the text after "Key" is " = Magery ",
    ''' and the result is "Magery".
    ''' </summary>
    Public Shared Function GetValueAfter(Word As String, Line As String) As String
        Dim ret As String = ""
        Line = RemoveComments(Line.Trim()) ' enleve les espaces en trop pour avoir GetValueAfter avec plus de chance de sucess
        Dim lowLine As String = Line.ToLower() ' Test avec le Line en minuscule
        Dim startAt As Integer = lowLine.IndexOf(Word.ToLower()) 'Debute a chercher a partir de la position ou GetValueAfter se trouve
        Line = Line.Substring(startAt + Len(Word), Len(Line) - (startAt + Len(Word))) ' On retrouve la valeur seulement a la minuscule de c'est possible

        Dim next_space As Boolean = True
        ' Tabs are removed throughout, but only the leading run of spaces and equals signs is
        ' skipped. After the first other character everything is kept, so for Word "a" the line "a
        ' = b = c" yields "b = c".
        For Each c As Char In Line.Replace(vbTab, "").ToCharArray()
            If next_space = True Then
                If c = " " Or c = "=" Or c = vbTab Then
                    ret &= " " 'Ajoute une espace
                Else
                    next_space = False
                    ret &= c
                End If
            Else
                ret &= c
            End If
        Next

        Return ret.Trim()
    End Function

End Class
End Namespace
