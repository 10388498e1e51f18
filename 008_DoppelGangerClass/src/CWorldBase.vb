''' <summary>
''' Shared state for world items and characters: the owning world, timer, type tag, serial and
''' position. GetProperty returns an empty string and SetProperty ignores its input, so subclasses
''' override both.
''' </summary>
Public Class CWorldBase
    Inherits CObjBase

    Public World As CWorld
    Public Timer As Integer
    Public WorldType As TWorldType
    Public Enum TWorldType
        CWorldBase
        CWorldItem
        CWorldChar
        CWorldPage
    End Enum
    Public Serial As Long

    Public P As CP

    Public Overrides Function GetProperty(ByVal propertyName As String, ByVal Line As Integer) As String
        GetProperty = ""
    End Function
    Public Overrides Sub SetProperty(ByVal propertyName As String, ByVal propertyValue As String, ByVal line As Integer)
    End Sub
End Class
