' The account web service (009_sphere) as 005's SOAP client calls it. The service must be served
' (host/web-serve) with dir = SPHERE_DIR; SPHERE_URL is its address.
Public Class SphereServiceTests
    Private ReadOnly S As New Garvadex.SphereAccounts.Service1()
    ''' <summary>
    ''' Path.Combine throws when SPHERE_DIR is unset, so every test needs it; all tests share this
    ''' one file and append to it.
    ''' </summary>
    Private ReadOnly AccountFile As String = Path.Combine(Environment.GetEnvironmentVariable("SPHERE_DIR"), "Accounts", "sphereacct.scp")

    Public Sub New()
        ' Falls back to a local default address when SPHERE_URL is not set.
        S.Url = If(Environment.GetEnvironmentVariable("SPHERE_URL"), "http://127.0.0.1:8089/sphere/sphere.asmx")
    End Sub

    ' The last lines of the account file
    Private Function Tail(ByVal n As Integer) As String()
        Dim lines As String() = File.ReadAllLines(AccountFile)
        ' Skip with a count at or below zero returns every line, so a file shorter than n comes
        ' back whole.
        Return lines.Skip(lines.Length - n).ToArray()
    End Function

    <Fact> Public Sub TestAccessWritesTheAccountFile()
        Assert.True(S.TestAccess())
        Assert.True(File.Exists(AccountFile))
    End Sub

    <Fact> Public Sub AccountFileExistSeesTheFileCreateAccountWrites()
        ' Deleted first so that the True below can only come from the file CreateAccount writes.
        File.Delete(AccountFile)
        Assert.False(S.AccountFileExist())
        S.CreateAccount("ana", "AB12", 1)
        Assert.True(S.AccountFileExist())
    End Sub

    <Fact> Public Sub SetPasswordAppendsLowercasedHash()
        Assert.True(S.SetPassword("bert", "5F9706BFAF87B74CDA08AE7B830DC6D0"))
        ' The hash is sent in upper case and stored in lower case, under its account header.
        Assert.Equal({"[bert]", "PANUHQVP=5s2cjs1i0pg286s57g6908vwy660rr91"}, Tail(2))
    End Sub

    <Fact> Public Sub CreateAccountWritesPlevelOnlyAboveOne()
        S.CreateAccount("cora", "AB12", 1)
        S.CreateAccount("dan", "CD34", 4)
        ' Level 1 writes no PLEVEL line, while 4 does.
        Assert.Equal({"[cora]", "PASSWORD=ab12", "[dan]", "PASSWORD=cd34", "PLEVEL=4"}, Tail(5))
    End Sub

    <Fact> Public Sub SetAccountStateAppendsBlockJailPlevel()
        Assert.True(S.SetAccountState("eli", True, False, 2))
        Assert.Equal({"[eli]", "BLOCK=1", "JAIL=0", "PLEVEL=2"}, Tail(4))
    End Sub

    <Fact> Public Sub MultiLineValuesAreRefused()
        ' Makes sure the file exists before its length is taken.
        S.TestAccess()
        Dim before As Long = New FileInfo(AccountFile).Length
        ' CreateAccount reports the refusal as a SOAP fault and the other two return False; the
        ' unchanged length shows that none of them appended anything.
        Assert.Throws(Of SoapException)(Sub() S.CreateAccount("eve" & vbLf & "PLEVEL=7", "AB12", 1))
        Assert.False(S.SetPassword("eve", "AB12" & vbCrLf & "PLEVEL=7"))
        Assert.False(S.SetAccountState("eve" & vbCr & "PLEVEL=7", False, False, 1))
        Assert.Equal(before, New FileInfo(AccountFile).Length)
    End Sub
End Class
