' Holds a tag's name and value and can be duplicated, so lists of tags can be copied with the
' Clone list extension.
Namespace Scripts
    Public Class CTag
        Implements ICloneable

        Protected xName As String
        Protected xValue As String


        Public Property Name As String
            Get
                Return xName
            End Get
            Set(value As String)
                xName = value
            End Set
        End Property

        Public Property Value As String
            Get
                Return xValue
            End Get
            Set(value As String)
                xValue = value
            End Set
        End Property

        ''' <summary>
        ''' MemberwiseClone gives a new CTag with both string fields, so setting the copy's
        ''' properties leaves the original unchanged.
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone
            Return CType(MyBase.MemberwiseClone, CTag)
        End Function
    End Class

End Namespace
