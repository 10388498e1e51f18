''' <summary>
''' Builds a new List that holds a Clone of each item, for any list whose element type implements
''' ICloneable.
''' </summary>
Module Extensions

    <System.Runtime.CompilerServices.Extension()>
    Public Function Clone(Of T As ICloneable)(
        ByVal listToClone As IList(Of T)) As IList(Of T)
        Return listToClone.Select(Function(item)
                                      Return DirectCast(item.Clone, T)
                                  End Function).ToList
    End Function


End Module
