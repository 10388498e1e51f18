''' <summary>
''' Base of the objects saved to a database: tracks whether the object is new, whether its
''' changes are saved, and whether it is to be deleted at the next save of its owner.
''' </summary>
Public MustInherit Class CBaseObj
    Protected xIsNew As Boolean = True
    Protected xIsSaved As Boolean = False

    Public ToDelete As Boolean = False

    Public ReadOnly Property IsNew() As Boolean
        Get
            Return xIsNew
        End Get
    End Property

    Public ReadOnly Property IsSaved() As Boolean
        Get
            Return xIsSaved
        End Get
    End Property

    ''' <summary>
    ''' Called once the object matches its stored row: it is no longer new and has no unsaved change.
    ''' </summary>
    Public Sub ClearCacheAfterSave()
        xIsNew = False
        xIsSaved = True
    End Sub

    Public Overridable Sub Save(ByVal clogin As String)
    End Sub

    Public Overridable Sub Delete(ByVal clogin As String)
    End Sub
End Class
