' Holds script classes: CClass keeps a name, a property list, events found by name and CTag
' name/value pairs matched without regard to case. CProperty and CDefname are plain name/value
' records, and CDefname lowercases both on assignment.
Namespace Scripts
Public Class CClass

    Public ClassName As String
    Public Properties As New CPropertyArray
    Public Events As New ArrayList

    Protected Tags As New ArrayList

    ''' <summary>
    ''' Only each stored name is lowercased, so EventName must already be lowercase to match.
    ''' </summary>
    Public Function IsEventDefined(ByVal EventName As String) As Boolean
        For Each e As CEvent In Events
            If e.Name.ToLower = EventName Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Matches as IsEventDefined does and returns the first match, or Nothing when there is none.
    ''' </summary>
    Public Function GetEvent(ByVal EventName As String) As CEvent
        For Each e As CEvent In Events
            If e.Name.ToLower = EventName Then Return e
        Next
        Return Nothing
    End Function

    ReadOnly Property TagCount() As Integer
        Get
            Return Tags.Count
        End Get
    End Property

    ''' <summary>
    ''' This is the default property, so an instance can be indexed like obj(i); an index outside 0
    ''' to TagCount - 1 makes ArrayList throw.
    ''' </summary>
    Default ReadOnly Property TagAt(ByVal number As Integer) As CTag
        Get
            Return Tags.Item(number)
        End Get
    End Property

    Public Sub SetTagValue(ByVal TagName As String, ByVal Value As String)
        Dim result As Boolean = False
        Dim t_TagName As String = TagName.ToLower
        ' Every tag whose name matches is updated, not only the first.
        For Each T As CTag In Tags
            If T.Name.ToLower = t_TagName Then
                T.Value = Value
                result = True
            End If
        Next
        If result = False Then
            ' A new tag keeps the caller's casing for its name, while lookups still ignore case.
            Dim T As New CTag
            T.Name = TagName
            T.Value = Value
            Tags.Add(T)
        End If
    End Sub

    Public Function Tag0(ByVal TagName As String) As String
        TagName = TagName.ToLower
        For Each T As CTag In Tags
            If T.Name.ToLower = TagName Then
                Return T.Value
            End If
        Next
        ' A missing tag reads as "0", so callers can treat unset tags as numeric zero.
        Tag0 = "0"
    End Function

End Class

' <summary>
'     Property Array. Each property can be called with
'     Properties.GetProperty(name)
' </summary>
Public Class CPropertyArray
    Inherits ArrayList

    Public Function GetProperty(ByVal Name As String) As String
        Return ""
    End Function

End Class


' <summary>
'   Generic Script Property
' </summary>
Public Class CProperty
    Public Enum T_Type
        [Integer] = 0
        [String] = 1
        [Single] = 2
        [Array] = 3
        Random = 4
    End Enum
    Public Type As T_Type
    Public Name As String
    Public Value As String
End Class

' <summary>
'     Definition of CDefname
'       - Name
'       - Value
' </summary>
Public Class CDefname
    Public Property Name() As String
        Get
            Return xName
        End Get
        Set(ByVal Value As String)
            xName = Value.ToLower
        End Set
    End Property

    Public Property Value() As String
        Get
            Return xValue
        End Get
        Set(ByVal value As String)
            xValue = value.ToLower
        End Set
    End Property

    Private xName As String
    Private xValue As String
End Class

End Namespace
