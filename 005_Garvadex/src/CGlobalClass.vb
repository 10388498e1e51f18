''' <summary>
''' Exposes read-only shared application metadata. Version returns the stored version string with a
''' debug marker appended, and Creator returns the stored creator name.
''' </summary>
Public Class CGlobalClass

    Private Shared xVersion As String = "2.0.0 BETA 1"
    Private Shared xCreator As String = "Miratix"

    Shared ReadOnly Property Version() As String
        Get
            Return xVersion & " [DEBUG]"
        End Get
    End Property

    Shared ReadOnly Property Creator() As String
        Get
            Return xCreator
        End Get
    End Property

End Class
