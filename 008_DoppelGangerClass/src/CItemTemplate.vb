' An item template defined in a script and filled one key/value pair at a time through
' SetProperty. The baseid, defname and defname2 values are stored lowercase, name is kept as
' given, and category, subsection and description are trimmed. Each item, buy or sell line becomes
' a CItemTemplateItem added to its list. The container and color keys are accepted and ignored,
' and any other key is logged with its script line. GetSellItem tries to resolve each sell entry
' of the template passed in. For an ID that matches neither an item nor a server template, it
' writes a console line that includes the server's defname value when one exists. It always
' returns Nothing.
Partial Public Class CItemTemplate
    Inherits CObjBase


    Public SellItems As ArrayList
    Public BuyItems As ArrayList
    Public Items As ArrayList


    Public Sub New()
        SellItems = New ArrayList
        BuyItems = New ArrayList
        Items = New ArrayList
    End Sub

    Public Function GetSellItem(ByVal t As CItemTemplate, ByVal w As CWorld) As CItemTemplate()
        For Each R As CItemTemplateItem In t.SellItems
            Dim def As CItemDef = CItemDef.GetItem(R.ItemID, w)
            If def Is Nothing Then
                Dim name As String = w.Server.GetDefnameValue(R.ItemID)
                If name Is Nothing Then
                    Dim tmp As CItemTemplate = w.Server.GetTemplate(R.ItemID)
                    If tmp Is Nothing Then
                        System.Console.WriteLine("GetItem(" & R.ItemID & ")" & _
                         " in " & t.GetTopDefname & IIf(t.Name = "", " ", " '" & t.Name & "'") & _
                         ", SCP=" & t.ScriptFile.FullPath.Name)
                    Else

                    End If
                Else
                    System.Console.WriteLine("GetItem(" & R.ItemID & ") DEFNAME='" & name & "'" & _
                         " in " & t.GetTopDefname & IIf(t.Name = "", " ", " '" & t.Name & "'") & _
                         ", SCP=" & t.ScriptFile.FullPath.Name)
                End If
            Else

            End If
        Next
        Return Nothing
    End Function

    Public Overrides Function GetProperty(ByVal propertyName As String, ByVal Line As Integer) As String
        Return ""
    End Function

    Public Overrides Sub SetProperty(ByVal propertyName As String, ByVal propertyValue As String, ByVal line As Integer)
        propertyValue = propertyValue.Trim
        Select Case propertyName.Trim.ToLower
            Case "baseid"       ' itemdef
                Me.BaseID = propertyValue.ToLower
            Case "defname"      ' itemdef
                Me.Defname = propertyValue.ToLower
            Case "defname2"     ' itemdef
                Me.Defname2 = propertyValue.ToLower
            Case "name"         ' itemdef
                Me.Name = propertyValue
            Case "container"    ' itemdef
            Case "item"         ' template
                Dim titem As New CItemTemplateItem(propertyValue)
                Items.Add(titem)
            Case "color"        ' itemdef
            Case "buy"          ' statics
                Dim buyitem As New CItemTemplateItem(propertyValue)
                BuyItems.Add(buyitem)
            Case "sell"         ' statics
                Dim sellitem As New CItemTemplateItem(propertyValue)
                SellItems.Add(sellitem)
            Case "category"     ' template
                Me.xCategory = propertyValue.Trim
            Case "subsection"   ' template
                Me.xSubsection = propertyValue.Trim
            Case "description"
                Me.xDescription = propertyValue.Trim
            Case Else
                CLog.Log(Me.ScriptFile, line, "unknown property '" & propertyName & "'")
        End Select
    End Sub

    Public Event LogEvent(ByVal message As String)
End Class
