''' <summary>
''' Holds an initially empty CStaticBlock array and a LocalLight integer.
''' </summary>
Public Class CSector
    Public Items() As CStaticBlock = New CStaticBlock() {}
    Public LocalLight As Integer
End Class
