''' <summary>
''' One template line split on commas, with the first field as ItemID. Two fields give an amount and
''' an empty chance. Three fields give the chance and then the amount. Any other field count leaves
''' both as Nothing.
''' </summary>
Public Class CItemTemplateItem
    Public ItemID As String
    Public Item As CItemDef
    Public ChanceCode As String
    Public AmountCode As String

    Public Sub New(ByVal Line As String)
        Dim spls() As String = Line.Split(New Char() {","c})
        If spls.Length >= 1 Then Me.ItemID = spls(0)
        If spls.Length = 2 Then
            Me.AmountCode = spls(1)
            Me.ChanceCode = ""
        End If
        If spls.Length = 3 Then
            Me.ChanceCode = spls(1)
            Me.AmountCode = spls(2)
        End If
    End Sub
End Class
