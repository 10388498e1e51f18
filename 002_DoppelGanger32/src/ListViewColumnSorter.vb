Imports System.Collections
Imports System.Windows.Forms

'ListView kontrolnn stunlar tarafndan dzenleyerek kullanlacak...
Public Class ListViewColumnSorter
    Implements System.Collections.IComparer

    ''' <summary>
    ''' Compares rows by the text of one column, ignoring case; numbers compare as text, so "100"
    ''' sorts before "20".
    ''' </summary>
    Private ColumnToSort As Integer       ' Sralama gerekletirilecek stun dizini belirtir.
    Private OrderOfSort As SortOrder      ' Sralama dzenini belirtir.
    ''' <summary>
    ''' Created without arguments, so it compares using the thread's current culture.
    ''' </summary>
    Private ObjectCompare As CaseInsensitiveComparer          ' Nesnelere basit karlatrma sunar.

    ''' <summary>
    ''' Sralayc nesnesini balatr.
    ''' </summary>
    Public Sub New()
        ' Order starts as None, where every pair compares equal, until a column is clicked.
        MyBase.New()

        ' Varsaylan kolon atand.
        ColumnToSort = 0

        ' Sralama yol iin varsaylan sralanm?
        OrderOfSort = SortOrder.None

        ' Bir sonraki atama bir nesne oluturur..., Yani, bu dizeyi tdr bir nesne.
        ObjectCompare = New CaseInsensitiveComparer()
    End Sub

    ''' <summary>
    ''' Bu yntem Compare ketle uygulamay zorunludur. Test allan 
    ''' deere gre ''x'' in ''y'' den daha byk yazl 'ye gre negatif tamsay deer x iermelidir
    ''' </summary>
    ''' <param name="x">first object.</param>
    ''' <param name="y">second object.</param>
    ''' <returns>The result of the comparison.</returns>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        ' Uygun ListViewItem-nesneleri elde edilir.
        Dim listviewX As ListViewItem = CType(x, ListViewItem)
        ' Each row must have a subitem at ColumnToSort; rows built in LoadClient carry six,
        ' indexes 0 to 5.
        Dim listviewY As ListViewItem = CType(y, ListViewItem)

        ' Karlatrma.
        Compare = ObjectCompare.Compare(listviewX.SubItems(ColumnToSort).Text, listviewY.SubItems(ColumnToSort).Text)

        'Uygun bir deer dndryoruz.
        If (OrderOfSort = SortOrder.Ascending) Then
            ' Eer her deer deitirmek, maddenin gre daha dk ikinci 
            ' ilk parametre olmak deer araasnda erir.
            Return Compare
        ElseIf (OrderOfSort = SortOrder.Descending) Then
            ' Eer her deer deitirmek, ilk parametre de byk ikinci 
            ' trd parametre olmak deer araalyor.
            Return (-Compare)
        Else
            ' Zaten balk temel ' ey yaparsanz arayan bir ' retmektir.
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Get veya etmek numaras stun tamsay ayarlar tablo.
    ''' </summary>
    ''' <value>Stun dizi. Varsaylan deer 0dr.</value>
    Public Property SortColumn() As Integer
        Set(ByVal Value As Integer)
            ' Not range-checked here; Compare indexes SubItems with this value directly.
            ColumnToSort = Value
        End Set
        Get
            Return ColumnToSort
        End Get
    End Property

    ''' <summary>
    ''' Sralama veya set gelen dzeni alr.
    ''' </summary>
    ''' <value>Sralama dzeni. Varsaylan deer dir <see cref="System.Windows.Forms.SortOrder.None">SortOrder.None</see>dr.</value>
    Public Property Order() As SortOrder
        Set(ByVal Value As SortOrder)
            ' Any value other than Ascending or Descending makes Compare return 0.
            OrderOfSort = Value
        End Set
        Get
            Return OrderOfSort
        End Get
    End Property

End Class
