''' <summary>
''' Typed list of item definitions with two lookups. Each lookup lowercases its argument and returns
''' the first match in list order, or Nothing if there is none. GetItemWithBaseID checks only
''' BaseID, while GetItem also accepts Defname or Defname2. The loops and the default Item property
''' cast every element to CItemDef.
''' </summary>
Public Class CItemDefArray
    Inherits ArrayList

    Public Function GetItemWithBaseID(ByVal baseid As String) As CItemDef

        baseid = baseid.ToLower
        For Each itm As CItemDef In Me
            If itm.BaseID = baseid Then
                Return itm
            End If
        Next

        Return Nothing
    End Function

    Public Function GetItem(ByVal defname As String) As CItemDef

        defname = defname.ToLower
        For Each itm As CItemDef In Me
            Select Case defname
                Case itm.BaseID, itm.Defname, itm.Defname2
                    Return itm
            End Select
        Next

        Return Nothing
    End Function

    Default Public Shadows Property Item(ByVal index As Integer) As CItemDef
        Get
            Return CType(MyBase.Item(index), CItemDef)
        End Get
        Set(ByVal Value As CItemDef)
            MyBase.Item(index) = Value
        End Set
    End Property
End Class
