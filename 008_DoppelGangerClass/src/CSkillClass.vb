''' <summary>
''' Describes one skill class parsed from script lines. SetProperty splits the defname into race,
''' class name and level, stores the stat fields, and sends any other key to a per-skill value slot.
''' Each slot in SkillValue sits at the same index as the matching CSkill in the world skill list
''' captured by the constructor. The default Skill property and SetProperty both find that slot by
''' walking the list by Key. ExportSkillClass then writes the classes of one race back out as a
''' script file.
''' </summary>
Public Class CSkillClass
    Inherits CObjBase

    Private xSkill() As CSkill
    Private SkillValue(-1) As Integer

    Private xInt As Short
    Private xStr As Short
    Private xDex As Short
    Private xSkillSum As Integer
    Private xStatSum As Short

    Private xRace As String = ""
    Private xClassName As String = ""
    Private xLevel As Byte = 0

    Public Sub New(ByVal scp As CScriptFile)

        ScriptFile = scp
        xSkill = scp.World.Skills.Skills
        ' An upper bound of xSkill.Length gives one more slot than there are skills. xSkill keeps
        ' the array it held at construction, and CSkillList.Add swaps in a new array, so classes
        ' must be created after all skills are loaded.
        ReDim Preserve SkillValue(xSkill.Length)

    End Sub

    Default Public ReadOnly Property Skill(ByVal skillname As String) As Integer

        Get

            ' Both sides are lower-cased, so the lookup ignores letter case. An unknown skill name
            ' yields 0 rather than an error.
            skillname = skillname.ToLower

            Dim SkillN As CSkill
            Dim i As Integer

            For Each SkillN In xSkill

                If SkillN.Key.ToLower = skillname Then
                    Return SkillValue(i)
                End If

                i += 1

            Next

            Return 0

        End Get

    End Property

    Public Overrides Function GetProperty(ByVal propertyName As String, ByVal Line As Integer) As String

        Return ""

    End Function

    Public Property Int() As Short
        Get
            Return xInt
        End Get

        Set(ByVal Value As Short)
            xInt = Value
        End Set
    End Property

    Public Property Str() As Short

        Get
            Return xStr
        End Get

        Set(ByVal Value As Short)
            xStr = Value
        End Set

    End Property

    Public Property Dex() As Short

        Get
            Return xDex
        End Get

        Set(ByVal Value As Short)
            xDex = Value
        End Set

    End Property

    Public Property SkillSum() As Integer

        Get
            Return xSkillSum
        End Get

        Set(ByVal Value As Integer)
            xSkillSum = Value
        End Set

    End Property

    Public Property StatSum() As Short

        Get
            Return xStatSum
        End Get

        Set(ByVal Value As Short)
            xStatSum = Value
        End Set

    End Property

    Public ReadOnly Property Race() As String

        Get
            Return xRace
        End Get

    End Property

    Public ReadOnly Property ClassName() As String

        Get
            Return xClassName
        End Get

    End Property

    Public ReadOnly Property Level() As Byte

        Get
            Return xLevel
        End Get

    End Property

    Public Overrides Sub SetProperty(ByVal propertyName As String, ByVal propertyValue As String, ByVal line As Integer)

        Select Case propertyName.ToLower.Trim

            Case "defname"
                Defname = propertyValue.ToLower

                ' For example, "elf_mage_3" gives race "elf", class "mage" and level 3, and
                ' "mage_3" gives class "mage", level 3 and no race. Any other shape clears all
                ' three. In the three-part form, CByte throws if the last part is not a number
                ' from 0 to 255.
                Dim Sp As String() = (propertyValue.Trim.Split(CChar("_")))

                If Sp.Length = 3 Then
                    xRace = Sp(0)
                    xClassName = Sp(1)
                    xLevel = CByte(Sp(2))
                ElseIf Sp.Length = 2 AndAlso IsNumeric(Sp(1)) Then
                    xClassName = Sp(0)
                    xLevel = CByte(Sp(1))
                    xRace = ""
                Else
                    xLevel = 0
                    xRace = ""
                    xClassName = ""
                End If

            Case "name"
                Name = propertyValue

            Case "statsum"
                ' Dots are stripped before conversion, so "700.0" is stored as 7000 and "95.5" as
                ' 955.
                xStatSum = CShort(CInt(propertyValue.Replace(".", "")))

            Case "skillsum"
                xSkillSum = CInt(propertyValue.Replace(".", ""))

            Case "str"
                xStr = CShort(propertyValue)

            Case "dex"
                xDex = CShort(propertyValue)

            Case "int"
                xInt = CShort(propertyValue)

            ' Any other key is treated as a skill key. The counter i tracks the CSkill's position,
            ' so the value lands in the matching SkillValue slot.
            Case Else

                Dim SkillN As CSkill
                Dim i As Integer

                For Each SkillN In xSkill

                    If SkillN.Key.ToLower = propertyName.ToLower Then
                        SkillValue(i) = CInt(propertyValue.Replace(".", ""))
                        ' Leaving here skips the unknown-property log below once a skill has
                        ' matched.
                        Exit Sub
                    End If

                    i += 1

                Next

                CLog.Log(ScriptFile, line, "unknown property '" & propertyName & "'")

        End Select

    End Sub

    Public Shared Sub ExportSkillClass(ByVal sk() As CSkillClass)

        Dim F As Integer = FreeFile()

        FileOpen(F, Environment.CurrentDirectory & "\Export\Garvadex_sys_classes.scp", OpenMode.Output)

        PrintLine(F, "//****************************************************************************")
        PrintLine(F, "// Script by : Garvadex / Miratix (Northmarch 2) ©2001-2004")
        PrintLine(F, "// www.garvadex.example")
        PrintLine(F, "//****************************************************************************")
        PrintLine(F, "//")
        PrintLine(F, "")

        Dim i As Integer = 0

        Dim Sk1 As CSkillClass
        For Each Sk1 In sk

            ' Only classes of this one race are exported. Because i counts only exported classes,
            ' section numbers run 1, 2, 3 with no gaps left by skipped entries.
            If Sk1.Race.ToLower = "landolor" Then
                i += 1

                PrintLine(F, "")
                PrintLine(F, "[SKILLCLASS " & i & "]")
                ' The race part is dropped from the defname, leaving the class and level joined by
                ' an underscore.
                PrintLine(F, "defname=" & Sk1.ClassName & "_" & Sk1.Level)
                PrintLine(F, "name=" & Sk1.ClassName & " niveau " & Sk1.Level)
                PrintLine(F, "statsum=" & CInt(Sk1.StatSum))
                PrintLine(F, "skillsum=" & Sk1.Fval(Sk1.SkillSum))
                PrintLine(F, "str=200")
                PrintLine(F, "int=200")
                PrintLine(F, "dex=200")

                Dim SkillN As CSkill
                ' The skill list is taken from the first element, so sk must hold at least one
                ' class. Every skill is written in list order, with 0 for any skill the class
                ' never set.
                For Each SkillN In sk(0).ScriptFile.World.Skills.Skills
                    PrintLine(F, SkillN.Key & "=" & Sk1.Fval(Sk1.Skill(SkillN.Key)))
                Next

            End If

        Next

        FileClose(F)

    End Sub

End Class
