' Holds script function records and parses single script lines into a name and its arguments.
' CNameValue splits a line at its first space, tab or equals sign. It then breaks the value on
' commas into trimmed Params.
Namespace Scripts

    Public Class CFunction

        Public rqPlevel As Integer
        Private _Name As String       '// Name of the function
        Public lBegin As Integer      '// Begining offset of the function
        Public lEnd As Integer            '// Ending offset of the function
        Public ReadOnly Lines As New List(Of String)

        Public ScriptFile As CScriptFile

        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                Me._Name = value
            End Set
        End Property

        ''' <summary>
        ''' Writes each function's name to the console on its own line, in array order.
        ''' </summary>
        Public Shared Sub ShowFunctions(ByVal functions() As CFunction)

            For Each function_ As CFunction In functions
                Console.WriteLine(function_.Name)
            Next

        End Sub



    End Class

    Public Class CNameValue

        Public Name As String = ""
        Public ARGS As String = ""

        Public Sub New()
        End Sub

        Public ReadOnly Property Value() As String
            Get
                Return ARGS
            End Get
        End Property

        ''' <summary>
        ''' Params is set only by the line constructor; without it the count is 0.
        ''' </summary>
        Public ReadOnly Property ParamCount() As Integer
            Get
                If Params Is Nothing Then Return 0
                Return Me.Params.Length
            End Get
        End Property

        Public Sub New(ByVal line As String)

            If line.Trim = "" Then
                Name = ""
                ARGS = ""

            End If


            ' Two-state scan: inName collects characters until the first separator, then
            ' separators are skipped until inValue starts, and inValue keeps every remaining
            ' character, including later spaces or "=".
            Dim inName As Boolean = True
            Dim inValue As Boolean = False
            Dim xName As String = ""
            Dim xValue As String = ""

            line = RemoveComments(line)
            Dim chars As Char() = line.ToCharArray
            For i = 0 To chars.Length - 1 Step +1

                Dim c As Char = chars(i)

                If inName = True Then
                    If CStr(c) = " " Or CStr(c) = "=" Or CStr(c) = Chr(9) Then
                        inName = False
                    Else
                        xName &= c
                    End If

                End If

                ' Runs in the same pass that ends the name, so the separator that closed the name
                ' is skipped here too.
                If inName = False And inValue = False Then
                    If CStr(c) = " " Or CStr(c) = "=" Or CStr(c) = Chr(9) Then
                    Else
                        inValue = True
                    End If

                End If

                If inValue Then xValue &= c

            Next

            Name = RemoveTabs(xName)
            ARGS = RemoveTabs(xValue)

            ' An ARGS of "21, 5" gives Params "21" and "5" after trimming, while an empty ARGS
            ' still gives one empty entry, so ParamCount is 1.
            Params = ARGS.Split(","c)

            For i = 0 To Params.Length - 1 Step +1
                Params(i) = Params(i).Trim
            Next
        End Sub

        Public Params() As String
    End Class

End Namespace
