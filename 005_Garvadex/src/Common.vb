' Helpers for reading and writing lines of a text script format, shared through a module with no
' fields, so no state passes between calls. They strip comments, split and join lists, pull tag
' names and values out of lines, and classify values, treating a leading "0" as hexadecimal and
' other numbers as decimal. Some build on each other: GetValueAfter cleans its line with
' RemoveComments, IsArray defers to IsRandom, and both tag readers find their start through
' GetDotPos. Others unpack 15-bit colors, format tenths and byte counts, and swap accented letters
' with two-character sequences in both directions.
Imports System.Text

Module Common


    ''' <summary>
    ''' Unpacks a 15-bit color: bits 10–14 are red, 5–9 green and 0–4 blue, each scaled by 8 to
    ''' 0–248. For 1091 (1024+64+3): red 1→8, green Int(34.09)=34 And 31=2→16, blue 3→24.
    ''' </summary>
    Public Function fixRGB(ByVal color As Short) As Integer
        Dim r, g, b As Short
        r = Int(color / 1024) And 31
        r = r * 8
        g = Int(color / 32) And 31
        g = g * 8
        b = (color And 31) And 31
        b = b * 8
        Return RGB(r, g, b)
    End Function
    ''' <summary>
    ''' Treats the integer as tenths, so 125 gives "12.5" and 120 gives "12.0".
    ''' </summary>
    Public Function Fval(ByVal number As Integer) As String
        Dim result As String
        Dim tempUngona As Single = number
        tempUngona /= 10

        Dim fInfo As New System.Globalization.NumberFormatInfo
        fInfo.CurrencyDecimalDigits = 1
        fInfo.CurrencyDecimalSeparator = "."
        fInfo.CurrencyGroupSeparator = ""
        result = tempUngona.ToString(fInfo)
        ' ToString with no format string uses general formatting, which drops the point for whole
        ' values, so ".0" is appended to keep one decimal.
        If result.IndexOf(".") = -1 Then
            result &= ".0"
        End If
        Return result
    End Function
    ''' <summary>
    ''' Accepts a plain number, or a string that becomes numeric once every dot is removed, so
    ''' "1.2.3" yields 123; anything else throws.
    ''' </summary>
    Public Function Eval(ByVal Expression As String) As Integer

        If IsNumeric(Expression) Then
            Return CType(Expression, Integer)
        End If

        ' InStr returns a position, and any nonzero position counts as True here.
        If InStr(Expression, ".") Then
            If IsNumeric(Expression.Replace(".", "")) Then
                Return CType(Expression.Replace(".", ""), Integer)
            Else
                Throw New Exception("Could not EVAL '" & Expression & "'")
            End If


        End If
        Throw New Exception("Could not EVAL '" & Expression & "'")
    End Function
    Public Function RemovePlurialKeys(ByVal str As String) As String
        ' All three removals ignore case. "%s%" and "%s" go before lone "%" so the "s" is dropped
        ' too: "bottle%s%" becomes "bottle", not "bottles".
        str = Replace(str, "%s%", "", , ,CompareMethod.Text)
        str = Replace(str, "%s", "",,,CompareMethod.Text)
        str = Replace(str, "%", "", , , CompareMethod.Text)

        Return str
    End Function
    Public Function ASCII2Unicode(ByVal str As String) As String

        ' Each listed two-character sequence becomes the accented letter shown beside it.
        ' UnicodeToSphereString maps most of these letters the other way.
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
    Public Function format_filesize(ByVal size As Long) As String
        Dim suffixes As String() = New String() {"{0} bytes", "{0} KB", "{0} MB", "{0} GB", "{0} TB", "{0} PB", "{0} EB", "{0} ZB", "{0} YB"}
        Dim fSize As Double = CType(size, Double)
        Dim i As Integer = 0

        ' Divides by 1024 until the value is below 1024 or the last suffix is reached;
        ' 100*f/1024/100 equals f/1024. For 1536 one pass gives 1.5, so the result is "1.5 KB".
        ' Zero and negative sizes never loop and stay in bytes.
        Do While (i < (suffixes.Length - 1) AndAlso (fSize >= 1024))
            fSize = (CType((100 * fSize), Double) / CType(1024, Double)) / CType(100, Double)
            i += 1
        Loop
        ' The pattern prints at most two decimals and groups thousands using the current culture's
        ' separators.
        Return String.Format(suffixes(i), fSize.ToString("###,###,##0.##"))
    End Function

    ''' <summary>
    ''' Joins items with separator between them and wraps each item in SeparatorValue; an empty list
    ''' gives "". With ",", and "'", the items 1 and 2 give "'1','2'".
    ''' </summary>
    Public Function Implode(ByVal separator As String, ByVal tb As ArrayList, Optional ByVal SeparatorValue As String = "") As String

        Dim i As Integer
        Dim pc As New StringBuilder

        For Each pr As String In tb
            If i > 0 Then
                pc.Append(separator)
            End If
            pc.Append(SeparatorValue & pr & SeparatorValue)
            i += 1
        Next
        Return pc.ToString
    End Function
    Public Function Implode(ByVal separator As String, ByVal tb As List(Of Integer), Optional ByVal SeparatorValue As String = "") As String
        Dim i As Integer
        Dim pc As New StringBuilder

        ' Declaring the loop variable As String converts each number to its text as it is read.
        For Each pr As String In tb
            If i > 0 Then
                pc.Append(separator)
            End If
            pc.Append(SeparatorValue & pr & SeparatorValue)
            i += 1
        Next
        Return pc.ToString
    End Function
    Public Function Implode(ByVal separator As String, ByVal tb As List(Of Short), Optional ByVal SeparatorValue As String = "") As String
        Dim i As Integer
        Dim pc As New StringBuilder

        For Each pr As String In tb
            If i > 0 Then
                pc.Append(separator)
            End If
            pc.Append(SeparatorValue & pr & SeparatorValue)
            i += 1
        Next
        Return pc.ToString
    End Function
    Public Function Implode(ByVal separator As String, ByVal tb As List(Of String), Optional ByVal SeparatorValue As String = "") As String
        Dim i As Integer
        Dim pc As New StringBuilder

        For Each pr As String In tb
            If i > 0 Then
                pc.Append(separator)
            End If
            pc.Append(SeparatorValue & pr & SeparatorValue)
            i += 1
        Next
        Return pc.ToString
    End Function
    ''' <summary>
    ''' Each element of the Array is converted to String by the loop variable's type.
    ''' </summary>
    Public Function Implode(ByVal separator As String, ByVal tb As Array, Optional ByVal SeparatorValue As String = "") As String
        Dim i As Integer
        Dim pc As New StringBuilder

        For Each pr As String In tb
            If i > 0 Then
                pc.Append(separator)
            End If
            pc.Append(SeparatorValue & pr & SeparatorValue)
            i += 1
        Next
        Return pc.ToString
    End Function
    ''' <summary>
    ''' Splits on every occurrence of between, keeping empty pieces: Explode(",", "a,,b") gives
    ''' {"a","","b"} and "a," gives {"a",""}. Input without the separator comes back as a
    ''' one-element array.
    ''' </summary>
    Public Function Explode(ByVal between As String, ByVal input As String) As String()
        ' An empty separator returns Nothing instead of an array.
        If between = String.Empty OrElse between = Nothing Then
            Return Nothing
        End If

      
        Dim cols As New List(Of String)

        Dim startPos As Integer = 0
        Dim fromPos As Integer = input.IndexOf(between, startPos)

        While (fromPos >= 0)
            cols.Add(input.Substring(startPos, fromPos - startPos))
            startPos = fromPos + between.Length
            fromPos = input.IndexOf(between, startPos)
        End While

        ' Text after the last separator, or the whole input if none was found, is always the final
        ' piece.
        cols.Add(input.Substring(startPos))

        Return cols.ToArray()
    End Function
    ''' <summary>
    ''' Turns accented letters into two-character sequences and removes every double quote.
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
        Str = Replace(Str, "à", "Ã" & ChrW(160))
        Str = Replace(Str, """", Nothing)
        Return Str
    End Function
    ''' <summary>
    ''' True when both braces occur anywhere in the value, in either order.
    ''' </summary>
    Public Function IsRandom(ByVal Val As String) As Boolean
        If InStr(Val, "{") <> 0 AndAlso InStr(Val, "}") <> 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Function IsArray(ByVal Val As String) As Boolean
        ' A comma marks a list only outside braces: "1,2" is a list, "{1,2}" is not.
        If InStr(Val, ",") <> 0 AndAlso IsRandom(Val) = False Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Function LastNameOfLine(ByVal line As String) As String
        Dim index As Integer
        ' The kept text starts at the last space, so it keeps that space when no apostrophe
        ' follows. A line without a space is kept whole.
        index = line.LastIndexOf(" ")
        If index >= 0 Then line = line.Substring(index)
        index = 0
        ' With an apostrophe, only the text after the last one is returned. " man's" gives "s" and
        ' " 'sword" gives "sword".
        If (InStr(line, "'") <> 0) Then
            index = line.LastIndexOf("'")
            Return line.Substring(index).Replace("'", "")
        Else
            Return line
        End If
    End Function
    Public Function RemoveComments(ByVal line As String) As String

        ' Cuts at the first "//", even one inside quoted text, then trims trailing whitespace.
        If (line.IndexOf("//") >= 0) Then
            line = Left(line, line.IndexOf("//"))
        End If
        Return line.TrimEnd()
    End Function
    Public Function GetValueAfter(ByVal Word As String, ByVal Line As String) As String
        Dim Buffer As String = ""
        Line = RemoveComments(Line.Trim)
        Dim LLine As String = Line.ToLower
        ' The search ignores case, and everything after the first match of Word is taken as the
        ' value.
        Dim fPos As Integer = LLine.IndexOf(Word.ToLower)


        Line = Line.Substring(fPos + Len(Word), (Len(Line) - (fPos + Len(Word))))
        Dim mustSpace As Boolean = True
        ' Tabs are removed from the whole remainder, not only the leading part. Leading spaces and
        ' "=" become spaces that the final Trim drops, so "NAME = Bob" with Word "name" gives
        ' "Bob"; later "=" signs are kept.
        For Each ch As Char In Line.Replace(Chr(9), "").ToCharArray
            If (mustSpace = True) Then
                If (CStr(ch) = " " OrElse CStr(ch) = "=" OrElse (CStr(ch) = Chr(9))) Then
                    Buffer &= " "
                Else
                    mustSpace = False
                    Buffer &= ch
                End If
            Else
                Buffer &= ch
            End If
        Next
        Return Buffer.Trim
    End Function
    Public Function RemoveSpace(ByVal str As String) As String
        Return str.Replace(" ", "")
    End Function
    Public Function RemoveTabs(ByVal str As String) As String
        Return str.Replace(Chr(9), "")
    End Function
    Public Function FirstPartIs(ByVal line As String, ByVal part As String) As Boolean
        ' Left returns the whole line when it is shorter than part, so a shorter line matches only
        ' if it equals part.
        If Left(line, Len(part)) = part Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Function FirstPart(ByVal Str As String) As String
        Str = Str.Trim()
        ' "NAME=Bob" gives "NAME" and "=x" gives an empty string, because the first piece before
        ' the separator is returned.
        Dim Separators As Char() = New Char() {" "c, "="c, Chr(9)}
        Dim SpaceSplitted As String() = Str.Split(Separators)
        If (SpaceSplitted.Length > 0) Then
            Return SpaceSplitted(0)
        Else
            Return Str
        End If
    End Function
    Public Function HexaToNumeric(ByVal hexa As String) As Integer
        ' The "&H" prefix lets VB's string-to-Integer conversion read the text as hexadecimal, so
        ' "1F" gives 31.
        Return ("&H" & hexa)
    End Function
    Public Function NumericToHexa(ByVal value As Integer) As String

        ' The leading "0" marks the text as hexadecimal for IsHexaDecimal, so 255 gives "0ff",
        ' which that check accepts.
        Return "0" & Hex(value).ToLower
    End Function
    Public Function GetDotPos(ByVal line As String) As Integer
        ' Returns -1 without a dot, so callers that add 1 start at the beginning of the line.
        Return line.IndexOf(".")
    End Function
    Public Function GetTagValueInLine(ByVal line As String) As String
        Dim mustSpace As Boolean = True
        Dim pastSpace As Boolean = False
        Dim Buffer As String = ""
        Dim EndBuffer As String = ""
        ' The name runs from after the first dot to the first space or "=". After that, every
        ' character except spaces and "=" is collected, so "TAG.color = 0 5" gives "05".
        Dim rest As String = line.Substring(GetDotPos(line) + 1)
        For Each ch As Char In rest.ToCharArray
            If (mustSpace = True) Then
                If (CStr(ch) = " " OrElse CStr(ch) = "=") Then
                    mustSpace = False
                Else
                    Buffer &= ch
                End If
            End If

            If (mustSpace = False) Then
                If (CStr(ch) = " " OrElse CStr(ch) = "=") Then

                Else
                    pastSpace = True
                    EndBuffer &= ch
                End If
            End If

        Next
        Return EndBuffer
    End Function
    Public Function GetTagNameInLine(ByVal line As String) As String
        Dim mustSpace As Boolean = True
        Dim pastSpace As Boolean = False
        Dim Buffer As String = ""
        Dim EndBuffer As String = ""
        ' Same scan as GetTagValueInLine, returning the part before the first space or "=":
        ' "TAG.color=5" gives "color", and a line without a dot is read from its start.
        Dim rest As String = line.Substring(GetDotPos(line) + 1)
        For Each ch As Char In rest.ToCharArray
            If (mustSpace = True) Then
                If (CStr(ch) = " " OrElse CStr(ch) = "=") Then
                    mustSpace = False
                Else
                    Buffer &= ch
                End If
            End If

            If (mustSpace = False) Then
                If (CStr(ch) = " " Or CStr(ch) = "=") Then

                Else
                    pastSpace = True
                    EndBuffer &= ch
                End If
            End If

        Next
        Return Buffer
    End Function
    Public Function IsDecimal(ByVal StrValue As String) As Boolean
        ' A leading "0" is left to IsHexaDecimal, so "0" and "012" are not decimal, while "10",
        ' "-5" and "1.5" are.
        If Not StrValue.StartsWith("0") AndAlso IsNumeric(StrValue) Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Function IsHexaDecimal(ByVal StrValue As String) As Boolean
        Select Case StrValue
            Case Nothing : Return False
            Case String.Empty : Return False
        End Select
        Dim c As Char
        Dim Int As Integer
        ' The value must start with "0" and every character must be 0–9, A–F or a–f. "0ff" passes,
        ' while "ff" and "0x1F" fail.
        If StrValue.StartsWith("0") Then
            For Each c In StrValue
                Int = Asc(c)
                If Int >= 48 AndAlso Int <= 57 Then
                ElseIf Int >= Asc("A") AndAlso Int <= Asc("F") Then
                ElseIf Int >= Asc("a") AndAlso Int <= Asc("f") Then
                Else
                    Return False
                End If
            Next
        Else
            Return False
        End If
        Return True
    End Function
End Module
