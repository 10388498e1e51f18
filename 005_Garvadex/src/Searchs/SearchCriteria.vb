Imports Garvadex.Util

Namespace Searchs

    ''' <summary>
    ''' Used to restrict search results
    ''' </summary>
    Public Enum SearchCriteria As Int16
        ''' <summary>
        ''' The underlying type is Int16, with fixed explicit values for numeric casts.
        ''' </summary>
        AllWords = 0
        AnyWords = 1
        Phrase = 2
    End Enum

End Namespace
