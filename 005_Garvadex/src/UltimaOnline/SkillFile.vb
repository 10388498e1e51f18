' Loads the skill list. The base constructor reads Skills.idx, then LoadSkills follows each index
' entry with a non-negative lookup into Skills.mul and reads one Boolean action flag followed by
' the name. Skipped entries leave no gap, so SkillIndex counts loaded skills, not index positions.
Namespace UltimaOnline
    Public Class CSkillFile : Inherits CIndexFile
        Private xSkills() As TSkill = New TSkill() {}
        Public ReadOnly Property Skills() As TSkill()
            Get
                Return xSkills
            End Get
        End Property
        Public Overrides ReadOnly Property IdxFile As String
            Get
                Return "Skills.idx"
            End Get
        End Property
        Public Overrides ReadOnly Property MulFile As String
            Get
                Return "Skills.mul"
            End Get
        End Property
        Private Sub LoadSkills()
            Dim fs = New System.IO.FileStream(xUltimaOnlineClient.Path.FullName & "\" & MulFile, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
            Dim br = New System.IO.BinaryReader(fs)
            Dim curSkill As TSkill
            Dim CurIndex As Integer = 0
            Dim LookUp As Integer
            ' For example, lookups 0, -1 and 40 give two skills: SkillIndex 0 comes from the first
            ' entry and SkillIndex 1 from the third.
            For Each Idx As TIndex In Index
                LookUp = Idx.LookUp
                If LookUp >= 0 Then
                    curSkill = New TSkill
                    ' Stream.Seek is 0-based, unlike VB Seek, so the lookup is used without adding
                    ' 1.
                    fs.Seek(LookUp, System.IO.SeekOrigin.Begin)
                    curSkill.isAction = br.ReadBoolean
                    ' ReadChars decodes with the reader's default encoding, UTF-8, and reads the
                    ' Idx.Length - 1 characters after the Boolean byte.
                    curSkill.Name = New String(br.ReadChars(Idx.Length - 1))
                    curSkill.SkillIndex = CurIndex
                    ' The array grows by one slot per loaded skill, starting from empty.
                    ReDim Preserve xSkills(xSkills.Length)
                    xSkills(UBound(xSkills)) = curSkill
                    CurIndex += 1
                End If
            Next
            fs.Close()
        End Sub
        Public Sub New(UltimaOnlineClient As CUltimaOnlineClient)
            MyBase.New(UltimaOnlineClient)
            ' Index is already filled here, because the base constructor ran ReadIdx.
            LoadSkills()
        End Sub
    End Class
    Public Class TSkill
        Public isAction As Boolean
        Public Name As String
        Public SkillIndex As Integer
    End Class
End Namespace
