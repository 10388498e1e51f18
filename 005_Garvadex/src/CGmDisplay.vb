Imports System.Data.SqlClient

''' <summary>
''' Holds flattened, read-only rows for listing team members with their team-type title. GetGMs
''' joins tblTeamMember to tblTeamType and builds one object per row. FullName then chooses the male
''' or female title by Sexe.
''' </summary>
Public Class CGmDisplay

    Public GmID As Integer
    Public NomM, NomF, NickName, Sexe As String
    Public IsDisabled As Boolean

    Public ReadOnly Property FullName As String
        Get
            ' Sexe is upper-cased at load, so a stored "m" matches. Any other value, including
            ' empty, uses NomF.
            If Sexe = "M" Then
                Return NomM & " " & NickName
            Else
                Return NomF & " " & NickName
            End If
        End Get
    End Property

    Public Shared Function GetGMs()

        ' Starts empty with an upper bound of -1 and grows by one per row read.
        Dim GmDisp(-1) As CGmDisplay
        Dim bsCom As New CBaseClass
        Dim cmdQueGm As New SqlCommand
        cmdQueGm.Connection = bsCom.CnGarvadex
        ' Ordering by IsDisabled puts active members (0) first, each group sorted by key.
        cmdQueGm.CommandText = "SELECT g.TeamType_NomM, g.TeamType_NomF, t.NickName, t.Sexe, t.PK_TeamMember, t.IsDisabled FROM tblTeamMember t INNER JOIN tblTeamType g ON t.FK_TeamType = g.PK_TeamType ORDER BY t.IsDisabled, t.PK_TeamMember"
        cmdQueGm.Connection.Open()
        Try
        Using drGm As SqlDataReader = cmdQueGm.ExecuteReader
        Do Until Not drGm.Read
            'create a new Gmdisplay for every result found.
            Dim GmDisplay As New CGmDisplay
            GmDisplay.NomM = drGm.Item(0)
            GmDisplay.NomF = drGm.Item(1)
            GmDisplay.NickName = drGm.Item(2)
            GmDisplay.Sexe = (drGm.Item(3) & "").ToUpper
            GmDisplay.GmID = drGm.Item(4)
            GmDisplay.IsDisabled = drGm.Item(5)

            'add display to results list
            ReDim Preserve GmDisp(UBound(GmDisp) + 1)
            GmDisp(UBound(GmDisp)) = GmDisplay
        Loop
        End Using
        Finally
            ' Runs even if reading throws, so the connection opened above is always closed.
            cmdQueGm.Connection.Close()
        End Try

        'return list of GMs.
        Return GmDisp
    End Function
End Class
