' Declares three plain value structures of integer fields: TIndex and Entry3D both hold lookup,
' length and extra, and Entry5D adds file and index.
Imports Microsoft.VisualBasic

Namespace UltimaOnline
  
	Public Structure TIndex
        Public LookUp As Int32
        Public Length As Int32
        Public Extra As Int32
	End Structure

    Public Structure Entry3D
        Public lookup As Integer
        Public length As Integer
        Public extra As Integer
    End Structure

    Public Structure Entry5D
        Public file As Integer
        Public index As Integer
        Public lookup As Integer
        Public length As Integer
        Public extra As Integer
    End Structure

End Namespace
