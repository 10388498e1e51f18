''' <summary>
''' Base class for script definitions that carry a name, identifiers, a list of CEvent handlers and
''' a list of CTag name/value pairs. Subclasses supply SetProperty and GetProperty. CScriptFile
''' fills Events directly and sends "tag." lines to SetTagValue. Event and tag lookups are
''' case-insensitive linear scans over the ArrayLists. Depending on the method, either the first or
''' the last matching entry wins.
''' </summary>
Public MustInherit Class CObjBase
    Inherits CScriptObj

    ''' <summary>
    ''' Holds CEvent objects. The lookups below cast each element to CEvent, so an element of any
    ''' other type makes them throw.
    ''' </summary>
    Public Events As New ArrayList
    ''' <summary>
    ''' Holds CTag objects in insertion order, which TagAt indexes directly.
    ''' </summary>
    Public Tags As New ArrayList

    Protected xDefname As String

    Public Property DefName() As String
        Get
            Return Me.xDefname
        End Get
        Set(ByVal Value As String)
            Me.xDefname = Value
        End Set
    End Property

    Protected xDefname2 As String

    Public Property DefName2() As String
        Get
            Return Me.xDefname2
        End Get
        Set(ByVal Value As String)
            Me.xDefname2 = Value
        End Set
    End Property

    Protected xBaseID As String

    Public Property BaseID() As String
        Get
            Return Me.xBaseID
        End Get
        Set(ByVal Value As String)
            Me.xBaseID = Value
        End Set
    End Property

    Protected xName As String

    Public Property Name() As String
        Get
            Return Me.xName
        End Get
        Set(ByVal Value As String)
            Me.xName = Value
        End Set
    End Property

    Public MustOverride Function SetProperty(ByVal Name As String, ByVal Value As String, ByVal line As Integer)
    Public MustOverride Function GetProperty(ByVal Name As String) As String

    ''' <summary>
    ''' The stored name is lowercased and trimmed, but the argument is only lowercased, so "
    ''' ontimer" with a leading space never matches. When the loop finds nothing, the function falls
    ''' through and returns the Boolean default, False.
    ''' </summary>
    Public Function IsEventDefined(ByVal EventName As String) As Boolean
        Dim ev As CEvent
        For Each ev In Events
            If ev.Name.ToLower.Trim = EventName.ToLower Then
                Return True
            End If
        Next
    End Function

    Public Function GetEvent(ByVal EventName As String) As CEvent
        EventName = EventName.ToLower
        For Each ev As CEvent In Me.Events
            ' As in IsEventDefined, the stored name is trimmed here. Returns Nothing when no
            ' event matches.
            If ev.Name.ToLower.Trim = EventName Then
                Return ev
            End If
        Next
    End Function

    ''' <summary>
    ''' Case-insensitive upsert: the first tag whose name matches gets the new value. With no match,
    ''' a new CTag is appended that keeps the caller's casing. An empty Value removes an existing
    ''' tag but still appends an empty tag for a new name.
    ''' </summary>
    Public Sub SetTagValue(ByVal TagName As String, ByVal Value As String)
        Dim mode As Boolean
        Dim idx, i As Integer
        Dim lowerName As String = TagName.ToLower
        Dim tag As CTag
        For Each tag In Tags
            If tag.Name.ToLower = lowerName Then
                tag.Value = Value
                mode = True
                ' i counts positions during the scan, so idx is the matched tag's index in Tags,
                ' used by RemoveAt below.
                idx = i
                Exit For
            End If
            i += 1
        Next

        If mode = False Then
            Dim t As New CTag
            t.Name = TagName
            t.Value = Value
            Tags.Add(t)
        Else
            If Value = "" Then
                ' Removal happens after the loop has exited, so the For Each enumeration over Tags
                ' is not disturbed.
                Tags.RemoveAt(idx)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Scans every tag, so the last case-insensitive match wins. A missing or blank value yields 0,
    ''' which the String return type turns into "0". For example, a tag "hits" with value "  "
    ''' returns "0".
    ''' </summary>
    Public Function Tag0(ByVal TagName As String) As String
        Dim tmpValue As String = "0"
        TagName = TagName.ToLower
        Dim tag As CTag
        For Each tag In Tags
            If tag.Name.ToLower = TagName Then
                tmpValue = tag.Value
            End If
        Next
        If tmpValue.Trim = "" Then
            Return 0
        End If
        Return tmpValue
    End Function
    ''' <summary>
    ''' Returns the value of the last tag whose name matches case-insensitively, or Nothing when
    ''' none matches.
    ''' </summary>
    Public Function Tag(ByVal TagName As String) As String
        TagName = TagName.ToLower
        Dim tmpValue As String
        Dim tg As CTag
        For Each tg In Tags
            If tg.Name.ToLower = TagName Then
                tmpValue = tg.Value
            End If
        Next
        Return tmpValue
    End Function

    Public ReadOnly Property TagCount() As Integer
        Get
            Return Tags.Count
        End Get
    End Property

    ''' <summary>
    ''' Default property, so obj(2) returns the third CTag. An index outside 0 to TagCount-1 throws
    ''' from the ArrayList.
    ''' </summary>
    Default Public ReadOnly Property TagAt(ByVal number As Integer) As CTag
        Get
            Return Tags(number)
        End Get
    End Property
End Class
