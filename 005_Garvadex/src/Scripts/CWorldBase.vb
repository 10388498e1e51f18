' Common base for world items and characters: owning world, timer, kind, serial and position.
Namespace Scripts
Public Class CWorldBase
    Inherits CObjBase

    Public World As CWorld
    Public Timer As Integer
    Public WorldType As TWorldType
    Public Serial As Long
    Public P As CP

    Public Enum TWorldType
        CWorldBase = 0
        CWorldItem = 1
        CWorldChar = 2
        CWorldPage = 3
    End Enum

    ''' <summary>
    ''' Both property accessors are no-ops here: reads give an empty string, writes store nothing.
    ''' </summary>
    Public Overrides Function GetProperty(ByVal propertyName As String, ByVal Line As Integer) As String
        Return ""
    End Function

    Public Overrides Sub SetProperty(ByVal propertyName As String, ByVal propertyValue As String, line As Integer)

    End Sub
End Class
End Namespace
