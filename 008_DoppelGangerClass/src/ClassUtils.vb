''' <summary>
''' Provides string helpers for parsing line-based script text: cutting "//" comments, removing tabs
''' and spaces, splitting a line into a name and its value, testing and converting decimal and hex
''' number text, evaluating simple two-operand operations, and mapping certain accented characters
''' to two-character sequences and back. The nested CNameValue derives from CScriptObj and calls its
''' RemoveComments and RemoveTabs in its constructor to split one line into Name, ARGS and trimmed
''' comma-separated Params. GetTagNameInLine and GetTagValueInLine both start after the position
''' returned by GetDotPos. Operation sends non-numeric operands through Eval and turns any runtime
''' error into an empty string. CSector is a plain holder of an item array and a light value.
''' </summary>
Public Class CScriptObj


    ''' <summary>
    ''' Function is 0 and each later member is one more, so Others is 11.
    ''' </summary>
    Public Enum ScriptType As Integer
        [Function] = 0
        Dialog
        Menu
        TypeDef
        Book
        Runes
        Events
        Plevel
        Resources
        Defmessage
        Obscene
        Others
    End Enum

    ''' <summary>
    ''' The order matters: "%s%" goes first, then "%s", then any lone "%", so "apple%s%" becomes
    ''' "apple". CompareMethod.Text makes the matching case-insensitive, so "%S" is removed too, and
    ''' the result never contains "%".
    ''' </summary>
    Public Function RemovePlurialKeys(ByVal str As String) As String
        str = Replace(str, "%s%", "", 1, -1, CompareMethod.Text)
        str = Replace(str, "%s", "", 1, -1, CompareMethod.Text)
        str = Replace(str, "%", "", 1, -1, CompareMethod.Text)
        Return str
    End Function

    Public Class CNameValue

        Inherits CScriptObj

        Public Name As String = ""
        Public ARGS As String = ""
        ''' <summary>
        ''' Stays Nothing after the parameterless constructor, which is why ParamCount checks for
        ''' Nothing and returns 0.
        ''' </summary>
        Public Params() As String

        Public ReadOnly Property Value() As String
            Get
                Return ARGS
            End Get
        End Property

        Public ReadOnly Property ParamCount() As Integer
            Get
                If Params Is Nothing Then Return 0
                Return Params.Length
            End Get
        End Property

        Sub New()

        End Sub

        Sub New(ByVal line As String)
            ' The line is not left here, so a blank line still goes through the parse below and
            ' ends with Params holding one empty string, giving a ParamCount of 1.
            If line.Trim = "" Then
                Name = ""
                ARGS = ""
            End If
            Dim firstpart As Boolean = True
            Dim secondpart As Boolean = False
            Dim pname As String = ""
            Dim pvalue As String = ""
            Dim res As Integer = 0
            Dim char1 As Char
            ' Comments are cut first, so text after "//" never reaches the name or the value.
            ' Spaces before the "//" stay and end up in ARGS.
            line = RemoveComments(line)
            Dim tabline() As Char = line.ToCharArray
            ' The name takes characters up to the first space, '=' or tab. Any run of those
            ' separators is then skipped, and from the first other character on, everything goes
            ' into the value, including later spaces and '='. For example, "x = 5 // note" gives
            ' Name "x" and ARGS "5 ".
            For Each char1 In tabline
                If firstpart Then
                    If char1 = " " Or char1 = "=" Or char1 = vbTab Then
                        firstpart = False
                    Else
                        pname = pname & char1
                    End If
                End If
                If Not firstpart And Not secondpart Then
                    If char1 = " " Or char1 = "=" Or char1 = vbTab Then
                    Else
                        secondpart = True
                    End If
                End If
                If secondpart Then pvalue = pvalue & char1
            Next

            Name = RemoveTabs(pname)
            ARGS = RemoveTabs(pvalue)

            ' Each piece is trimmed, so "0481, red" gives Params "0481" and "red", while ARGS
            ' keeps the untrimmed text.
            Params = ARGS.Split(",")
            For res = 0 To Params.Length - 1
                Params(res) = Params(res).Trim
            Next


        End Sub

    End Class

    ''' <summary>
    ''' Each replacement swaps a fixed two-character sequence beginning with "Ã" for one accented
    ''' character. UnicodeToSphereString writes most of these sequences back.
    ''' </summary>
    Public Function ASCII2Unicode(ByVal str As String) As String

        str = Replace(str, "Ã" & ChrW(160), "à")
        str = Replace(str, "Ã€", "À")
        str = Replace(str, "Ã©", "é")
        str = Replace(str, "Ã‰", "É")
        str = Replace(str, "Ã¨", "è")
        str = Replace(str, "Ãˆ", "È")
        str = Replace(str, "Ã´", "ô")
        str = Replace(str, "Ã‚", "Â")
        str = Replace(str, "Ã¢", "â")
        str = Replace(str, "Ã®", "î")
        str = Replace(str, "Ã§", "ç")
        str = Replace(str, "Ãª", "ê")
        str = Replace(str, "Ã¹", "ù")
        str = Replace(str, "Ã«", "ë")
        str = Replace(str, "Ã»", "û")
        Return str
    End Function

    ''' <summary>
    ''' The integer is read as tenths. For example, 125 becomes "12.5", and 120 formats as "12", so
    ''' ".0" is appended to give "12.0". A new NumberFormatInfo is culture-independent, so the
    ''' separator is "." whatever the current culture.
    ''' </summary>
    Public Function Fval(ByVal number As Integer) As String
        Dim result As Single = number
        Dim res As String
        result = result / 10
        Dim dgi As New System.Globalization.NumberFormatInfo
        dgi.CurrencyDecimalDigits = 1
        dgi.CurrencyDecimalSeparator = "."
        dgi.CurrencyGroupSeparator = ""
        res = result.ToString(dgi)
        If res.IndexOf(".") = -1 Then res = res & ".0"
        Return res

    End Function

    ''' <summary>
    ''' Numeric text is converted with CInt, which rounds any fraction. Other text that contains
    ''' dots is retried with every dot removed, so "1.2.3" gives 123. Anything else throws.
    ''' </summary>
    Public Function Eval(ByVal Expression As String) As Integer
        If IsNumeric(Expression) Then
            Return CInt(Expression)
        Else
            If InStr(Expression, ".") Then
                If IsNumeric(Expression.Replace(".", "")) Then Return CInt(Expression.Replace(".", ""))
                Throw New Exception("Could not EVAL '" & Expression & "'")
            Else
                Throw New Exception("Could not EVAL '" & Expression & "'")
            End If

        End If

    End Function


    ''' <summary>
    ''' Text that starts with "0" counts as not decimal, so "0481" and "0" both give False, while
    ''' "-5" gives True.
    ''' </summary>
    Public Function IsDecimal(ByVal StrValue As String) As Boolean
        If IsNumeric(StrValue) Then If StrValue.StartsWith("0") = False Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Hex text here must begin with "0", and after lowercasing and trimming the rest may hold only
    ''' digits or the letters a to f (Asc 97 to 102). So "0ff" passes, and "0x1f" fails on the x.
    ''' </summary>
    Public Function IsHexaDecimal(ByVal StrValue As String) As Boolean

        Select Case StrValue
            Case Is = Nothing, ""
                Return False
        End Select

        Dim isFirst As Boolean = True
        Dim CHAR1 As Char

        For Each CHAR1 In LCase(StrValue.Trim)
            If isFirst Then
                If CHAR1 = "0" Then
                    isFirst = False
                Else
                    Return False
                End If

            Else

                If Char.IsNumber(CHAR1) Then Continue For
                If Char.IsLetter(CHAR1) Then
                    If Not (Asc(CHAR1) >= 97 And Asc(CHAR1) <= 102) Then Return False
                Else

                    Return False
                End If
            End If


        Next
        Return True

    End Function

    ''' <summary>
    ''' Any error, including Eval throwing on text it cannot read or CLng overflowing, jumps to
    ''' FuncError and yields "". An operator not listed also yields "".
    ''' </summary>
    Public Function Operation(ByRef source As Object, ByVal nb1 As String, ByVal op As String, ByVal nb2 As String) As String

        ' this function execute an operation like =(5*2) , where nb1 = "5", op = "*", nb2 = "2"

        On Error GoTo FuncError

        If IsNumeric(nb1) = False Then
            nb1 = Eval(nb1)
        End If
        If IsNumeric(nb2) = False Then
            nb2 = Eval(nb2)
        End If


        ' "+" joins the operands as text, so "5" and "2" give "52", while "*" gives "10". With
        ' "|", 12 and 10 give 14.
        Select Case op
            Case "*" : Operation = CDbl(nb1) * CDbl(nb2)
            Case "/" : Operation = CDbl(nb1) / CDbl(nb2)
            Case "+" : Operation = nb1 & nb2
            Case "-" : Operation = CDbl(nb1) - CDbl(nb2)
            Case "|" : Operation = CLng(nb1) Or CLng(nb2)
            ' This clears the bits of the second value from the first: 12 &~ 10 gives 4.
            Case "&~" : Operation = CLng(nb1) And Not CLng(nb2)
            Case Else : Operation = ""
        End Select
        Exit Function
FuncError:
        Operation = ""
    End Function

    Public Function RemoveSpace(ByVal str As String) As String
        Return str.Replace(" ", "")

    End Function

    Public Function RemoveTabs(ByVal str As String) As String
        Return str.Replace(vbTab, "")
    End Function

    ''' <summary>
    ''' An empty part always matches, because Left$ then returns "".
    ''' </summary>
    Public Function FirstPartIs(ByVal line As String, ByVal part As String) As Boolean

        If Left$(line, Len(part)) = part Then Return True Else Return False

    End Function
    ''' <summary>
    ''' Split always returns at least one element, so res(0) is the text before the first space, '='
    ''' or tab. "name=val" gives "name", and a line that starts with a separator gives "".
    ''' </summary>
    Public Function FirstPart(ByVal Str As String) As String

        Dim sep() As Char = New Char() {" ", "=", vbTab}
        Dim res() As String = Str.Split(sep)
        If res.Length > 0 Then Return res(0) Else Return Str

    End Function

    Public Function HexaToNumeric(ByVal hexa As String) As Long
        ' The "&H" prefix makes CLng parse the text as hex, so "0ff" gives 255. Text that is not
        ' hex throws.
        Return CLng("&H" & hexa)
    End Function

    Public Function NumericToHexa(ByVal value As Integer) As String
        ' The leading "0" makes the output pass IsHexaDecimal, so 255 gives "0ff".
        Return "0" & Hex(value).ToLower

    End Function


    ''' <summary>
    ''' Returns -1 when there is no dot, so callers that add 1 start at index 0 and scan the whole
    ''' line.
    ''' </summary>
    Public Function GetDotPos(ByVal line As String) As Integer
        Return line.IndexOf(".")
    End Function


    ''' <summary>
    ''' The scan starts after the first dot. Unlike CNameValue, only space and '=' separate here,
    ''' and every space or '=' after the name is dropped rather than kept. So "tag.color = 0481 red"
    ''' returns "0481red".
    ''' </summary>
    Public Function GetTagValueInLine(ByVal line As String) As String
        Dim firstpart As Boolean = True
        Dim secondpart As Boolean = False
        Dim pname As String = ""
        Dim pvalue As String = ""
        Dim char1 As Char

        Dim str As String = line.Substring(Me.GetDotPos(line) + 1)

        Dim tabline() As Char = str.ToCharArray
        For Each char1 In tabline
            If firstpart Then
                If char1 = " " Or char1 = "=" Then
                    firstpart = False
                Else
                    pname = pname & char1
                End If
            End If
            If Not firstpart Then
                If char1 = " " Or char1 = "=" Then
                Else
                    secondpart = True
                    pvalue = pvalue & char1
                End If


            End If

        Next

        Return pvalue

    End Function

    ''' <summary>
    ''' Uses the same scan as GetTagValueInLine but returns the part before the first space or '=';
    ''' "tag.color = 0481" gives "color".
    ''' </summary>
    Public Function GetTagNameInLine(ByVal line As String) As String
        Dim firstpart As Boolean = True
        Dim secondpart As Boolean = False
        Dim pname As String = ""
        Dim pvalue As String = ""
        Dim char1 As Char

        Dim str As String = line.Substring(Me.GetDotPos(line) + 1)

        Dim tabline() As Char = str.ToCharArray
        For Each char1 In tabline
            If firstpart Then
                If char1 = " " Or char1 = "=" Then
                    firstpart = False
                Else
                    pname = pname & char1
                End If
            End If
            If Not firstpart Then
                If char1 = " " Or char1 = "=" Then
                Else
                    secondpart = True
                    pvalue = pvalue & char1
                End If


            End If

        Next

        Return pname
        
    End Function


    ''' <summary>
    ''' No replacement output contains a character searched for later, so the order of these lines
    ''' does not change the result. Every double quote is also removed.
    ''' </summary>
    Public Function UnicodeToSphereString(ByVal Str As String) As String
        Str = Replace(Str, "À", "Ã€")
        Str = Replace(Str, "é", "Ã©")
        Str = Replace(Str, "É", "Ã‰")
        Str = Replace(Str, "è", "Ã¨")
        Str = Replace(Str, "È", "Ãˆ")
        Str = Replace(Str, "ô", "Ã´")
        Str = Replace(Str, "Â", "Ã‚")
        Str = Replace(Str, "â", "Ã¢")
        Str = Replace(Str, "î", "Ã®")
        Str = Replace(Str, "ç", "Ã§")
        Str = Replace(Str, "ê", "Ãª")
        Str = Replace(Str, "ù", "Ã¹")
        Str = Replace(Str, "à", "Ã ")
        Str = Replace(Str, """", Nothing)
        Return Str
    End Function

    Public Function IsRandom(ByVal Val As String) As Boolean
        ' Both braces only need to appear somewhere, in any order, so "}x{" also counts.
        If InStr(Val, "{") > 0 And InStr(Val, "}") > 0 Then Return True
        Return False
    End Function
    Public Function IsArray(ByVal Val As String) As Boolean
        ' InStr gives an Integer, which is And-ed bitwise with the Boolean (-1 or 0). For "1,2", 2
        ' And -1 is 2, which is nonzero and so True. For "{1,2}" the right side is 0, so the
        ' result is False.
        If (InStr(Val, ",")) And (IsRandom(Val) = False) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' The cut keeps the last space, so "walk north" gives " north". If a quote is present, only
    ''' the text after the last quote is returned, so a line ending in a quote gives "".
    ''' </summary>
    Public Function LastNameOfLine(ByVal line As String) As String
        Dim pos As Integer = line.LastIndexOf(" ")
        If pos < 0 Then pos = 0
        line = line.Substring(pos)
        pos = 0
        If InStr(line, "'") Then
            pos = line.LastIndexOf("'")
            Return line.Substring(pos).Replace("'", "")
        Else
            Return line
        End If


    End Function


    Public Function RemoveComments(ByVal line As String) As String

        ' Cuts at the first "//" wherever it appears in the line; the spaces before it are kept.
        If InStr(line, "//") Then line = Left(line, line.IndexOf("//"))
        Return line
    End Function

    ''' <summary>
    ''' The word is found ignoring case, and everything after it is taken. Tabs are removed, leading
    ''' spaces and '=' are dropped by the final Trim, and the text after the first other character
    ''' is kept whole. For example, "Color = 0481 // red" with the word "color" gives "0481".
    ''' </summary>
    Public Function GetValueAfter(ByVal Word As String, ByVal Line As String) As String

        Dim isFirstPart As Boolean = True
        Dim Temp As String = "", Temp2 As String
        Line = Me.RemoveComments(Line.Trim)
        Temp2 = Line.ToLower
        Dim firs As Integer = Temp2.IndexOf(Word.ToLower)
        Line = Line.Substring(firs + Len(Word), Len(Line) - (firs + Len(Word)))

        Dim CHAR1 As Char
        For Each CHAR1 In Line.Replace(vbTab, "").ToCharArray()

            If isFirstPart Then
                If CHAR1 = " " Or CHAR1 = "=" Or CHAR1 = vbTab Then
                    Temp = Temp & " "
                Else
                    isFirstPart = False
                    Temp = Temp & CHAR1
                End If
            Else
                Temp = Temp & CHAR1
            End If

        Next

        Return Temp.Trim

    End Function


End Class

Public Class CSector
    ''' <summary>
    ''' Starts as an empty array rather than Nothing, so Items.Length is 0 without a null check.
    ''' </summary>
    Public Items() As CStaticBlock = {}
    Public LocalLight As Integer
End Class
