''' <summary>
''' Asks for the name of a new subclass. OK and Cancel close the dialog through their DialogResult;
''' after OK, className holds the name typed.
''' </summary>
Public Class frmNewClass

    Public ReadOnly Property className() As String
        Get
            Return txtName.Text
        End Get
    End Property

End Class
