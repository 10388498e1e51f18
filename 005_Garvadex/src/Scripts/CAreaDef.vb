' Turns area and region definitions from script key/value lines into objects. CAreaDef and CRegion
' each take one property at a time through SetProperty. SetProperty matches the trimmed,
' lowercased key, stores the trimmed value and reports unknown keys through CLog with the script
' file and line. CAreaDef parses "p" and "rect" values into CP and CRect objects at once. CRegion
' keeps them as raw strings and converts its flags text to a number, and in both classes repeated
' "rect" lines add up rather than replace each other.
Namespace Scripts

    Public Class CAreaDef
        Inherits CObjBase

        Public Event LogEvent(ByVal message As String)

        Public Flags As String
        ''' <summary>
        ''' Starts as an empty array and grows by one for each rect line that parses, so it is never
        ''' Nothing.
        ''' </summary>
        Public Rect() As CRect = New CRect() {}
        Public P As CP
        Public xGroup As String
        Public IsRoom As Boolean

        Public [Class] As String
        Public Resources As String


        ''' <summary>
        ''' Untyped list of event names, one entry per "events" line, kept in script order.
        ''' </summary>
        Public EventList As New ArrayList

        Public Overrides Function GetProperty(propertyName As String, Line As Integer) As String

            Return ""
        End Function

        Public Property Group As String
            Get
                ' Joining with an empty string turns a Nothing field into "", so callers never
                ' receive Nothing.
                Return xGroup & ""
            End Get
            Set(value As String)
                xGroup = value
            End Set
        End Property

        Public Overrides Sub SetProperty(propertyName As String, propertyValue As String, Line As Integer)
            ' Because of this trim, every stored value, and the text passed to CP and CRect, has
            ' no surrounding spaces.
            propertyValue = propertyValue.Trim
            Select Case propertyName.Trim.ToLower
                Case "name"
                    Me.Name = propertyValue
                Case "p"
                    P = New CP(propertyValue)
                Case "group"
                    xGroup = propertyValue
                Case "rect"

                    Try

                        ' The CRect is built before the array grows, so a line that fails to parse
                        ' leaves Rect unchanged.
                        Dim oRect As New CRect(propertyValue)
                        ' Grows the array by one and keeps the existing entries: with length 2,
                        ' ReDim to upper bound 2 gives length 3, and the new rectangle lands at
                        ' index 2.
                        ReDim Preserve Rect(Rect.Length)
                        Rect(UBound(Rect, 1)) = oRect

                    Catch e As Exception

                        ' A parse failure is logged and skipped, so the rest of the definition
                        ' still loads.
                        CLog.Log(Me.ScriptFile, Line, "unable to convert '" & propertyValue _
                        & "' into object '" & propertyName & "'")


                    End Try

                Case "flags"
                    Me.Flags = propertyValue
                Case "events"
                    EventList.Add(propertyValue)

                Case "resources"
                    Resources = propertyValue

                Case "class"
                    [Class] = propertyValue

                Case Else
                    CLog.Log(Me.ScriptFile, Line, "unknown property '" & propertyName _
                                  & "' for type " & Me.GetType().ToString)

            End Select

        End Sub

    End Class


    ''' <summary>
    ''' Point parsed from comma-separated text; X, Y, Z and Map default to zero.
    ''' </summary>
    Public Class CP

        Public X As Integer = 0
        Public Y As Integer = 0
        Public Z As Integer = 0
        Public Map As Integer = 0

        Public Overrides Function ToString() As String

            ' Z is shown only when it is positive, and Map is never shown: X=10, Y=20, Z=0 gives
            ' "10,20", and Z=5 gives "10,20,5".
            Return CStr(X & "," & Y) & IIf(Z > 0, "," & Z, "")
        End Function

        Public Sub New(ByVal line As String)
            ' Drops everything up to and including the first "=", so "P=1,2" and "1,2" parse the
            ' same way.
            If InStr(line, "=") Then line = line.Substring(line.IndexOf("=") + 1)
            line = line.Trim
            Dim values() As String = line.Split(","c)

            If values.Length = 1 Then
                X = CInt(values(0))
                Y = 0
            End If

            If values.Length >= 2 Then
                X = CInt(values(0))
                Y = CInt(values(1))
            End If

            If values.Length >= 3 Then
                Z = CInt(values(2))
            End If

            ' Map is read only when there are exactly four parts: "10,20,5,1" gives X=10, Y=20,
            ' Z=5, Map=1.
            If values.Length = 4 Then
                Map = CInt(values(3))
            End If

        End Sub
    End Class

    Public Class CRect
        Public X1, Y1, X2, Y2 As Integer
        Public Map As Integer = 0
        Public Sub New(ByVal line As String)

            ' At least four parts are needed, or the indexing below throws, which CAreaDef catches
            ' and logs; a fifth part sets Map, so "0,0,100,50,2" gives Map=2.
            Dim points() As String = line.Split(","c)

            X1 = CInt(points(0))
            Y1 = CInt(points(1))
            X2 = CInt(points(2))
            Y2 = CInt(points(3))

            If points.Length >= 5 Then
                Map = CInt(points(4))
            End If

        End Sub
    End Class

    ''' <summary>
    ''' Region definition that keeps its rectangles and point as unparsed text and its flags as a
    ''' number.
    ''' </summary>
    Public Class CRegion
        Inherits CObjBase

        Public Event LogEvent(ByVal message As String)

        Protected xGroup As String
        ''' <summary>
        ''' Holds one raw rect string per "rect" line, in script order; RectCount and the default
        ''' indexer read it.
        ''' </summary>
        Protected xRect As New ArrayList
        Protected xFlags As Integer
        Protected xP As String
        Public IsRoom As Boolean

        Public Property Group() As String
            Get
                Return xGroup
            End Get
            Set(value As String)
                xGroup = value
            End Set
        End Property

        Public ReadOnly Property RectCount() As Integer
            Get
                Return xRect.Count
            End Get
        End Property

        ''' <summary>
        ''' Default indexer over the stored rect strings; valid IDs run from 0 to RectCount - 1.
        ''' </summary>
        Default Public Property Rect(ByVal ID As Integer) As String
            Get
                Return CStr(xRect(ID))
            End Get
            Set(value As String)
                xRect(ID) = value
            End Set
        End Property


        ''' <summary>
        ''' Each member is a distinct power of two, so members can be combined with Or and tested
        ''' against Flags with And.
        ''' </summary>
        Public Enum RegionFlag

            REGION_ANTIMAGIC_ALL = 1
            REGION_ANTIMAGIC_RECALL_IN = 2
            REGION_ANTIMAGIC_RECALL_OUT = 4
            REGION_ANTIMAGIC_GATE = 8
            REGION_ANTIMAGIC_TELEPORT = 16
            REGION_ANTIMAGIC_DAMAGE = 32


            REGION_FLAG_SHIP = &H40  ' ship may enter this region.
            REGION_FLAG_NOBUILDING = &H80 ' if i enter this region turn off my keys.
            REGION_FLAG_ANNOUNCE = &H200    ' we should announce that we enter this region.
            REGION_FLAG_INSTA_LOGOUT = &H400 ' Logout on the spot without needing to wait.
            REGION_FLAG_UNDERGROUND = &H800 ' same as set z=-5 extends down as well.
            REGION_FLAG_NODECAY = &H1000 ' Items here don't decay
            REGION_FLAG_SAFE = &H2000    ' Its safe here.
            REGION_FLAG_GUARDED = &H4000 ' We call the guards for any crime here.
            REGION_FLAG_NO_PVP = &H8000 ' This area is no go for any players vs. players interactions!
            REGION_FLAG_ARENA = &H10000     ' give access to TELEKILL commands.

        End Enum

        Public Property Flags() As Integer
            Get
                Return xFlags
            End Get
            Set(value As Integer)
                xFlags = value
            End Set
        End Property

        Public Property P() As String
            Get
                Return xP
            End Get
            Set(value As String)
                xP = value
            End Set
        End Property

        Public Overrides Function GetProperty(PropertyName As String, Line As Integer) As String
            Return ""
        End Function

        Public Overrides Sub SetProperty(PropertyName As String, PropertyValue As String, line As Integer)

            If PropertyValue Is Nothing Then PropertyValue = ""
            PropertyValue = PropertyValue.Trim

            Select Case PropertyName.Trim.ToLower
                Case "baseid"
                    Me.BaseID = PropertyValue

                Case "defname"
                    Me.Defname = PropertyValue

                Case "defname2"
                    Me.Defname2 = PropertyValue

                Case "name"
                    Me.Name = PropertyValue

                Case "group"
                    Me.xGroup = PropertyValue

                Case "rect"
                    xRect.Add(PropertyValue)

                Case "p"
                    Me.xP = PropertyValue

                Case "flags"
                    ' HexaToNumeric converts the flags text, and the result is stored as a number
                    ' so it can be tested against RegionFlag bits.
                    Me.xFlags = HexaToNumeric(PropertyValue)

                ' These keys are accepted and ignored, which keeps them out of the
                ' unknown-property log.
                Case "class"

                Case "resources"

                Case "events"

                Case Else

                    CLog.Log(Me.ScriptFile, line, "unknown property '" & PropertyName _
                        & "' for type " & Me.GetType().ToString)


            End Select

        End Sub

    End Class

End Namespace
