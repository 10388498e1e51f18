''' <summary>
''' Shared helpers for script objects and the file reader: expression evaluation, hexadecimal
''' detection and conversion, and parsing of script lines. Eval strips blanks and reduces the
''' innermost parentheses through recursive calls. It then splits once at a chosen operator and
''' passes both sides to Operation, which calls Eval again on any side that is not numeric. The
''' string helpers keep no state. CScriptFile relies on RemoveComments, FirstPartIs, FirstPart and
''' GetValueAfter while reading lines.
''' </summary>
Public Class CScriptObj

#Region "Player expression"

    Public Function Eval(ByVal Expression As String) As String
        Expression = RemoveSpace(Expression)
        Expression = RemoveTabs(Expression)
        While InStr(Expression, "(") <> 0

            ' LastIndexOf("(") finds the innermost opening parenthesis, and the first ")" after it
            ' closes it. So "(1+(2*3))" evaluates "2*3" first, and Replace then substitutes the
            ' result for every identical "(2*3)".
            Dim tmp As String = Eval(Expression.Substring(Expression.LastIndexOf("(") + 1, Expression.IndexOf(")", Expression.LastIndexOf("(")) - Expression.LastIndexOf("(") - 1))
            Expression = Expression.Replace(Expression.Substring(Expression.LastIndexOf("("), Expression.IndexOf(")", Expression.LastIndexOf("(")) - Expression.LastIndexOf("(") + 1), tmp)
        End While
        While InStr(Expression, "*") Or InStr(Expression, "/") Or InStr(Expression, "+") Or InStr(Expression, "-") Or InStr(Expression, "&~") Or InStr(Expression, "|")
            Dim arr() As String = Expression.Split("*")
            Dim opPos As Integer = -1
            Dim op As String = ""
            ' Operators are tried in the listed order, and the first one that has a usable
            ' occurrence is split at its last occurrence. For "8-2*3", "-" at index 1 gives
            ' Operation("8","-","2*3"), whose right side evaluates to 6, so the result is 2. One
            ' pass is enough because Operation recurses into both sides.
            For Each o As String In New String() {"|", "&~", "+", "-", "*", "/"}
                Dim p As Integer = Expression.LastIndexOf(o)
                ' p > 0 leaves a leading minus alone. The previous-character test skips a minus
                ' that follows another operator, so "4*-2" splits at "*" and gives -8.
                If p > 0 AndAlso "*/+-|~&".IndexOf(Expression(p - 1)) < 0 Then
                    opPos = p
                    op = o
                    Exit For
                End If
            Next
            If opPos > 0 Then
                Expression = CStr(Operation(Nothing, Expression.Substring(0, opPos), op, Expression.Substring(opPos + op.Length)))
            End If
            Exit While

        End While
        ' A result that starts with "0" and holds only hex digits is read as hexadecimal, so "010"
        ' becomes "16".
        If IsHexaDecimal(Expression) Then
            Expression = HexaToNumeric(Expression)
        End If
        Return Expression
    End Function

#End Region

#Region "Booleans"

    ''' <summary>
    ''' Numeric strings that start with "0" count as not decimal, matching IsHexaDecimal's
    ''' leading-zero rule. So "12" is decimal but "012" is not.
    ''' </summary>
    Public Function IsDecimal(ByVal StrValue As String) As Boolean
        If IsNumeric(StrValue) Then
            If StrValue.ToCharArray.GetValue(0) = "0" Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns True only when the first character is "0" and every character is a digit or a-f in
    ''' either case, as in "0a1F". An empty or blank string also gives True because the loop never
    ''' runs.
    ''' </summary>
    Public Function IsHexaDecimal(ByVal StrValue As String) As Boolean
        Dim isAHexaDec As Boolean = True
        Dim first As Boolean = True
        Dim c As Char
        For Each c In StrValue.Trim
            If first Then
                If c <> "0" Then
                    isAHexaDec = False
                End If
                first = False
            End If
            If Char.IsNumber(c) Or (Char.IsLetter(c) And _
                (Char.ToLower(c) = "a" Or Char.ToLower(c) = "b" Or Char.ToLower(c) = "c" Or Char.ToLower(c) = "d" Or Char.ToLower(c) = "e" Or Char.ToLower(c) = "f")) Then
            Else
                isAHexaDec = False
            End If
        Next
        Return isAHexaDec
    End Function

#End Region


#Region "Operations"

    ''' <summary>
    ''' Arithmetic operators return Double, while "|" and "&amp;~" work on Long bits, so "12&amp;~4"
    ''' gives 8. Any conversion error jumps to pb, is logged and returns "". An unknown operator is
    ''' logged and returns Nothing.
    ''' </summary>
    Public Function Operation(ByRef source As Object, ByVal nb1 As String, ByVal op As String, ByVal nb2 As String)
        On Error GoTo pb
        If Not IsNumeric(nb1) Then
            nb1 = Eval(nb1)
        End If
        If Not IsNumeric(nb2) Then
            nb2 = Eval(nb2)
        End If
        If op = "*" Then
            Return CDbl(nb1) * CDbl(nb2)
        ElseIf op = "/" Then
            Return CDbl(nb1) / CDbl(nb2)
        ElseIf op = "+" Then
            Return nb1 & nb2
        ElseIf op = "-" Then
            Return CDbl(nb1) - CDbl(nb2)
        ElseIf op = "|" Then
            Return CLng(nb1) Or CLng(nb2)
        ElseIf op = "&~" Then
            Return CLng(nb1) And Not CLng(nb2)
        Else
            DEBUG_ERR(" in CValue.Operator() Description : Unknown Operator")
        End If
        Exit Function
pb:
        DEBUG_ERR(" in CValue.Operator() Description : " & Err.Description)
        Return ""
    End Function


#End Region

#Region "String functions"

    Public Function RemoveSpace(ByVal str As String)
        str = str.Replace(" ", "")
        Return str
    End Function
    Public Function RemoveTabs(ByVal str As String)
        str = str.Replace(Chr(9), "")
        Return str
    End Function
    Public Function FirstPartIs(ByVal line As String, ByVal part As String) As Boolean
        If Left(line, Len(part)) = part Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns the text before the first space, so "[itemdef 0eed]" gives "[itemdef".
    ''' </summary>
    Public Function FirstPart(ByVal Str As String) As String
        Dim tbln() As String = Str.Split(" "c)
        If tbln.Length > 0 Then
            Return tbln(0)
        Else
            Return Str
        End If
    End Function
    ''' <summary>
    ''' A leading "0" means hexadecimal, so "01f" gives 31. Any other string is converted as plain
    ''' decimal, and an empty string throws at GetValue(0).
    ''' </summary>
    Public Function HexaToNumeric(ByVal hexa As String) As Long
        If hexa.ToCharArray.GetValue(0) = "0" Then
            Return CLng("&H" & hexa)
        Else
            Return CLng(hexa)
        End If
    End Function
    ''' <summary>
    ''' The "0" prefix lets the result go back through HexaToNumeric, so 255 becomes "0FF" and back
    ''' to 255.
    ''' </summary>
    Public Function NumericToHexa(ByVal value As Integer) As String
        Return "0" & Hex(value)
    End Function


    Public Function GetDotPos(ByVal line As String) As Integer
        Return line.IndexOf(".")
    End Function

    ''' <summary>
    ''' Skips to the first dot, then returns everything after the first space or "=", with all
    ''' spaces and "=" removed. So "tag.color = 0481" gives "0481". Without a dot, the whole line is
    ''' scanned.
    ''' </summary>
    Public Function GetTagValueInLine(ByVal line As String) As String

        Dim first As Boolean = True
        Dim nstart As Boolean = False
        Dim strname As String
        Dim strvalue As String

        Dim namestart As Integer

        Dim strtmp As String
        strtmp = line.Substring(GetDotPos(line) + 1)
        Dim c As Char
        For Each c In strtmp.ToCharArray
            If first Then
                If c = " " Or c = "=" Then
                    first = False
                Else
                    strname &= c
                End If
            End If

            If Not first Then
                If c = " " Or c = "=" Then
                Else
                    nstart = True
                    strvalue &= c
                End If
            End If

        Next
        Return strvalue
    End Function

    ''' <summary>
    ''' Uses the same scan as GetTagValueInLine but returns the name part, so "tag.color = 0481"
    ''' gives "color".
    ''' </summary>
    Public Function GetTagNameInLine(ByVal line As String) As String

        Dim first As Boolean = True
        Dim nstart As Boolean = False
        Dim strname As String
        Dim strvalue As String

        Dim namestart As Integer

        Dim strtmp As String
        strtmp = line.Substring(GetDotPos(line) + 1)
        Dim c As Char
        For Each c In strtmp.ToCharArray
            If first Then
                If c = " " Or c = "=" Then
                    first = False
                Else
                    strname &= c
                End If
            End If

            If Not first Then
                If c = " " Or c = "=" Then
                Else
                    nstart = True
                    strvalue &= c
                End If
            End If

        Next
        Return strname
    End Function

    ''' <summary>
    ''' Replaces a fixed set of accented characters, each with a two-character sequence, and removes
    ''' all double quotes.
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
        Str = Replace(Str, """", "")
        Return Str
    End Function

    ''' <summary>
    ''' Any string containing both "{" and "}" counts, whatever their order.
    ''' </summary>
    Public Function IsRandom(ByVal Val As String) As Boolean

        If InStr(Val, "{") > 0 And InStr(Val, "}") > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' A comma marks a list unless the brace test matches, so "{1,5}" is random while "1,5" is an
    ''' array.
    ''' </summary>
    Public Function IsArray(ByVal Val As String) As Boolean

        If InStr(Val, ",") And IsRandom(Val) = False Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Keeps the text from the last space onward, including that space. If that text holds a quote,
    ''' only what follows the last quote is returned, so "x 'abc" gives "abc".
    ''' </summary>
    Public Function LastNameOfLine(ByVal line As String) As String
        Dim idx As Integer = line.LastIndexOf(" ")
        If idx >= 0 Then line = line.Substring(idx)
        idx = 0
        If InStr(line, "'") Then
            idx = line.LastIndexOf("'")
            Return line.Substring(idx).Replace("'", "")
        Else
            Return line
        End If
    End Function

    ''' <summary>
    ''' Cuts at the first "//", so "weight 5 // heavy" becomes "weight 5 ".
    ''' </summary>
    Public Function RemoveComments(ByVal line As String) As String
        If InStr(line, "//") Then
            line = Left(line, line.IndexOf("//"))
        End If
        Return line
    End Function

    ''' <summary>
    ''' Finds Word case-insensitively and takes what follows it. All tabs are removed, and leading
    ''' spaces and "=" are turned into spaces before the final Trim. So ("dmg", "DMG = 5") gives
    ''' "5". Returns "" when Word is absent.
    ''' </summary>
    Public Function GetValueAfter(ByVal Word As String, ByVal Line As String)
        Dim first As Boolean
        Dim Buffer As String = ""
        Line = RemoveComments(Line.Trim)
        Dim nline As String = Line.ToLower
        Dim pos As Integer = nline.IndexOf(Word.ToLower)
        If pos < 0 Then Return ""
        Line = Line.Substring(pos + Len(Word), Len(Line) - (pos + Len(Word)))
        first = True
        Dim c As Char
        For Each c In Line.Replace(Chr(9), "").ToCharArray
            If first Then
                If c.ToString = " " Or c.ToString = "=" Or c = Chr(9) Then
                    Buffer &= " "
                Else
                    first = False
                    Buffer &= c.ToString
                End If
            Else
                Buffer &= c.ToString
            End If

        Next
        Return Buffer.Trim
    End Function

#End Region


End Class
