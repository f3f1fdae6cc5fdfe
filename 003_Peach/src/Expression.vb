''' <summary>
''' Parses and rewrites lines of a small text notation in which markers and values are written
''' inline and end with semicolons. Most methods find the first regex match in a string, return its
''' parts, and often cut or replace that match in the caller's ByRef string. GetJtouS reads its
''' numbers through GetValue, and LjData builds on Lname. LjData also strips its own "例-…集" marker
''' from the text before creating several helper objects from the same string and joining their
''' texts with ';'. No state is kept between calls; everything passes through the string arguments.
''' </summary>
Public Class Expression

    ''' <summary>
    ''' Only the first match is read, and with isD it is cut from txt together with the spaces
    ''' around it. A missing pair and an empty value both return "", so callers cannot tell them
    ''' apart.
    ''' </summary>
    Shared Function GetValue(ByRef txt As String, ByVal nm As String, Optional ByVal isD As Boolean = False) As String

        ' The value is digits, dots and bars between two copies of nm, as SetValue writes it: "数
        ' 3000|2000 数;" gives "3000|2000". nm is inserted into the pattern as regex text.
        Dim pattern As String = "\s*" & nm & "\s*(?<name>[0-9|\.]*)\s*" & nm & "\s*;"
        If Text.RegularExpressions.Regex.IsMatch(txt, pattern) Then
            Dim Mh As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(txt, pattern)
            If isD = True Then
                txt = New Text.RegularExpressions.Regex(pattern).Replace(txt, "", 1)
            End If
            Return Mh.Groups("name").Value
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Rewrites the first pair in place or appends a new one. Spaces the pattern absorbs before the
    ''' old pair collapse to one, so "a   数1数;b" becomes "a 数 5 数;b" for V = "5". V is not checked,
    ''' so a value with other characters is written but no longer matches, and the next call appends
    ''' a second pair.
    ''' </summary>
    Shared Sub SetValue(ByRef txt As String, ByVal nm As String, ByVal V As String)
        Dim pattern As String = "\s*" & nm & "\s*[0-9|\.]*\s*" & nm & "\s*;"

        If Text.RegularExpressions.Regex.IsMatch(txt, pattern) Then
            Dim Mh As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(txt, pattern)
            txt = New Text.RegularExpressions.Regex(pattern).Replace(txt, " " & nm & " " & V & " " & nm & ";", 1)

        Else
            txt = txt & " " & nm & " " & V & " " & nm & ";"
        End If

    End Sub
    ''' <summary>
    ''' Reads the first "变 x;" marker, where x is one printable ASCII character or one from the
    ''' enclosed-number ranges, removes the marker and returns x upper-cased. For example, "变 b;"
    ''' gives "B". Because ';' is inside the class, "变;;" captures ";", which the Replace turns into
    ''' "".
    ''' </summary>
    Shared Function GetChang(ByRef txt As String) As String
        Dim pattern As String = "\s*变\s*(?<name>[\x21-\x7E\u2460-\u249B\u3200-\u32FF])\s*;"
        If Text.RegularExpressions.Regex.IsMatch(txt, pattern) Then
            Dim Mh As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(txt, pattern)
            txt = New Text.RegularExpressions.Regex(pattern, Text.RegularExpressions.RegexOptions.IgnoreCase).Replace(txt, "", 1)
            Dim S As String = Mh.Groups("name").Value
            S = S.Replace(";", "")
            Return S.ToUpper
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Tries the three-, two- and one-code forms in that order and returns how many codes were
    ''' found, or 0 with all outputs cleared. As \s* may match nothing and the name class includes
    ''' digits, digits can be split between codes and name: "变 12;" returns 1 with cd1 = 1 and m =
    ''' "2", and "变 123 a;" returns 3 with codes 1, 2, 3.
    ''' </summary>
    Shared Function GetChang2(ByRef txt As String, ByRef cd1 As Integer, ByRef cd2 As Integer, ByRef cd3 As Integer, ByRef m As String) As Integer
        cd1 = 0 : cd2 = 0 : cd3 = 0
        m = ""
        Dim pattern1 As String = "\s*变\s*(?<cd1>\d+|\.|\-)\s*(?<cd2>\d+|\.|\-)\s*(?<cd3>\d+|\.|\-)\s*(?<name>[\x21-\x7E\u2460-\u249B\u3200-\u32FF])\s*;"
        Dim pattern2 As String = "\s*变\s*(?<cd1>\d+|\.|\-)\s*(?<cd2>\d+|\.|\-)\s*(?<name>[\x21-\x7E\u2460-\u249B\u3200-\u32FF])\s*;"
        Dim pattern3 As String = "\s*变\s*(?<cd1>\d+|\.|\-)\s*(?<name>[\x21-\x7E\u2460-\u249B\u3200-\u32FF])\s*;"
        If Text.RegularExpressions.Regex.IsMatch(txt, pattern1) Then
            Dim Mh As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(txt, pattern1)
            ' Val turns "." and "-" into 0, and a code too large for Integer makes this conversion
            ' throw an OverflowException.
            cd1 = Val(Mh.Groups("cd1").Value)
            cd2 = Val(Mh.Groups("cd2").Value)
            cd3 = Val(Mh.Groups("cd3").Value)
            m = Mh.Groups("name").Value.ToUpper
            ' Only the first marker of the matched form is removed; later markers stay for another
            ' call.
            txt = New Text.RegularExpressions.Regex(pattern1, Text.RegularExpressions.RegexOptions.IgnoreCase).Replace(txt, "", 1)

            Return 3
        ElseIf Text.RegularExpressions.Regex.IsMatch(txt, pattern2) Then
            Dim Mh As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(txt, pattern2)
            cd1 = Val(Mh.Groups("cd1").Value)
            cd2 = Val(Mh.Groups("cd2").Value)
            m = Mh.Groups("name").Value.ToUpper
            If m = "" Then m = Mh.Groups("cd2").Value.ToUpper
            txt = New Text.RegularExpressions.Regex(pattern2, Text.RegularExpressions.RegexOptions.IgnoreCase).Replace(txt, "", 1)

            Return 2


        ElseIf Text.RegularExpressions.Regex.IsMatch(txt, pattern3) Then
            Dim Mh As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(txt, pattern3)
            cd1 = Val(Mh.Groups("cd1").Value)
            m = Mh.Groups("name").Value.ToUpper
            txt = New Text.RegularExpressions.Regex(pattern3, Text.RegularExpressions.RegexOptions.IgnoreCase).Replace(txt, "", 1)
            Return 1
        End If

        Return 0
    End Function
    ''' <summary>
    ''' Handles only the five-code form. Unless all five codes and the name are present, the result
    ''' is 0 and txt is untouched.
    ''' </summary>
    Shared Function GetChang3(ByRef txt As String, ByRef cd1 As Integer, ByRef cd2 As Integer, ByRef cd3 As Integer, ByRef cd4 As Integer, ByRef cd5 As Integer, ByRef m As String) As Integer
        cd1 = 0 : cd2 = 0 : cd3 = 0 : cd4 = 0 : cd5 = 0
        m = ""
        Dim pattern1 As String = "\s*变\s*(?<cd1>\d+|\.|\-)\s*(?<cd2>\d+|\.|\-)\s*(?<cd3>\d+|\.|\-)\s*(?<cd4>\d+|\.|\-)\s*(?<cd5>\d+|\.|\-)\s*(?<name>[\x21-\x7E\u2460-\u249B\u3200-\u32FF])\s*;"
        If Text.RegularExpressions.Regex.IsMatch(txt, pattern1) Then

            Dim Mh As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(txt, pattern1)
            cd1 = Val(Mh.Groups("cd1").Value)
            cd2 = Val(Mh.Groups("cd2").Value)
            cd3 = Val(Mh.Groups("cd3").Value)
            cd4 = Val(Mh.Groups("cd4").Value)
            cd5 = Val(Mh.Groups("cd5").Value)
            m = Mh.Groups("name").Value.ToUpper
            ' Only the marker is dropped, and only when a count is returned.
            If cd1 > 0 Then txt = txt.Remove(Mh.Index, Mh.Length).TrimStart
            ' Counts the leading positive codes; cd4 and cd5 do not affect it. If cd1 is not
            ' positive the result is 0, the same as no match, and txt is left as it was.
            If cd1 > 0 And cd2 > 0 And cd3 > 0 Then Return 3
            If cd1 > 0 And cd2 > 0 Then Return 2
            If cd1 > 0 Then Return 1
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Reads the "数" value without removing it and returns its whole numbers in order, deleting
    ''' each first match from the working copy. "3000|2000" gives {3000, 2000}, and "1.5" gives {1,
    ''' 5} because the dot only separates. The result is Nothing when there is no value.
    ''' </summary>
    Shared Function GetJtouS(ByRef txt As String) As List(Of Integer)
        Dim data As String = GetValue(txt, "数", False)
        If data = "" Then Return Nothing

        Dim pattern2 As String = "-?\d+"
        Dim result As New List(Of Integer)
        Do While Text.RegularExpressions.Regex.IsMatch(data, pattern2)
            result.Add(Val(Text.RegularExpressions.Regex.Match(data, pattern2).Value))
            data = New Text.RegularExpressions.Regex(pattern2).Replace(data, "", 1)
        Loop

        Return result
    End Function
    ''' <summary>
    ''' Needs at least one whitespace character before the digits at the very start: " 42x" gives
    ''' 42, while "42" and "x 42" give 0.
    ''' </summary>
    Shared Function GetInt(ByVal txt As String) As Integer
        Dim pattern1 As String = "^\s+\d+"
        If Text.RegularExpressions.Regex.IsMatch(txt, pattern1) Then
            Dim Mh As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(txt, pattern1)

            Return Val(Mh.Value)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Takes the first single digit followed by optional spaces and ';', which is only the last
    ''' digit of a longer number. The return value drops that ';' and its spaces. Txt gets the next
    ''' number, " ; ", then the old digit: "ab 3;" returns "ab3" and leaves Txt as "ab4 ; 3", and a
    ''' 9 becomes "10 ; 9". With no match, Txt stays and its trimmed copy is returned.
    ''' </summary>
    Shared Function RaiseNO(ByRef Txt As String) As String
        Dim st As String = Txt
        Dim pattern As String = "\s*(?<no>\d)\s*;"

        If Text.RegularExpressions.Regex.IsMatch(st, pattern) Then
            Dim M As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(st, pattern)
            Dim nostr As String = M.Groups("no").Value
            st = New Text.RegularExpressions.Regex(pattern).Replace(st, nostr, 1)
            Dim no As Integer = Val(nostr) + 1
            Txt = New Text.RegularExpressions.Regex(pattern).Replace(Txt, no & " ; " & M.Groups("no").Value, 1)

        End If
        Return Trim(st)
    End Function

    ''' <summary>
    ''' Same search as RaiseNO, but Txt keeps only the increased number and " ; ", so "ab 3;"
    ''' becomes "ab4 ; ". The result is "" when nothing matches.
    ''' </summary>
    Shared Function RaiseNO2(ByRef Txt As String) As String
        Dim st As String = Txt
        Dim pattern As String = "\s*(?<no>\d)\s*;"

        If Text.RegularExpressions.Regex.IsMatch(st, pattern) Then
            Dim M As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(st, pattern)
            Dim nostr As String = M.Groups("no").Value
            st = New Text.RegularExpressions.Regex(pattern).Replace(st, nostr, 1)
            Dim no As Integer = Val(nostr) + 1
            Txt = New Text.RegularExpressions.Regex(pattern).Replace(Txt, no & " ; ", 1)
            Return Trim(st)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Repeatedly takes the first listed token, trailing space included, and replaces every copy of
    ''' that exact text with GetU of its lower-cased first word. Matching is case sensitive and has
    ''' no word boundary, so "any " also loses its "y ".
    ''' </summary>
    Shared Sub RaiseA(ByRef Txt As String)
        Dim pattern1 As String = "(?<Name>Jm [A-Z0-9a-z]\d* |y |yt |yu |yd |xqm |xqg |yt |yy )"
        While Text.RegularExpressions.Regex.IsMatch(Txt, pattern1)
            Dim Mh As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Txt, pattern1)
            Dim Name As String = Mh.Value
            Dim st As String = GetU(Name.Split(" "c)(0).ToLower)
            Txt = Txt.Replace(Name, st)
        End While
    End Sub
    ''' <summary>
    ''' Switch returns the value of the first true condition, or Nothing when none holds, as for
    ''' "y", "yu", "yd" or "yy". RaiseA's String.Replace then deletes those tokens.
    ''' </summary>
    Shared Function GetU(ByVal Name As String) As String
        Return Switch(Name = "xqm", ";",
                      Name = "jm", ";",
                      Name = "xqg", "蠶",
                          Name = "yt", ";")
    End Function
    ''' <summary>
    ''' The first matching shape wins. A whole "name(args);" line is 0 if it contains "导出",
    ''' otherwise 4; then "属性 a = b;" is 3, "图 a = (b);" is 2 and "a = b;" is 1. Written without
    ''' spaces, "x=f(a);" counts as a call and gives 4, while "x = f(a);" gives 1.
    ''' </summary>
    Shared Function GetDataType(ByVal txt As String) As Integer
        Dim pattern As String = "^\s*\S+\s*\(\s*(?<Name>\S+)\s*.*\);\s*$"
        If Text.RegularExpressions.Regex.IsMatch(txt, pattern) Then
            If InStr(txt, "导出") > 0 Then Return 0 Else Return 4
        End If
        pattern = "\s*属性\s*(?<Name>\S+)\s*[=]\s*(?<value>\S+)\s*;\s*"
        If Text.RegularExpressions.Regex.IsMatch(txt, pattern) Then
            Return 3
        End If
        pattern = "\s*图\s*(?<Name>\S+)\s*[=]\s*\(\s*(?<value>.+)\s*\)\s*;\s*"
        If Text.RegularExpressions.Regex.IsMatch(txt, pattern) Then
            Return 2
        End If
        pattern = "\s*(?<Name>\S+)\s*[=]\s*(?<value>.+)\s*;$"
        If Text.RegularExpressions.Regex.IsMatch(txt, pattern) Then
            Return 1
        End If
        pattern = "^\s*\S+\s*\(\s*(?<Name>\S+)\s*(?<value>.*)\);\s*$"
        If Text.RegularExpressions.Regex.IsMatch(txt, pattern) Then
            Return 5
        End If

        ' A line matching no shape also gives 0, the same as an export call.
        Return 0
    End Function

    ''' <summary>
    ''' Returns the leading name with any spaces before it and the opening parenthesis, and with
    ''' isDl cuts that prefix from Txt. "  foo (a);" gives "  foo (", while "f(g(x));" gives "f(g("
    ''' because \S+ backtracks only to the last usable '('.
    ''' </summary>
    Shared Function Lname(ByRef Txt As String, Optional ByVal isDl As Boolean = False) As String
        Dim pattern As String = "^\s*(?<Name>\S+)\s*\("
        If Text.RegularExpressions.Regex.IsMatch(Txt, pattern) Then
            Dim Mh As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Txt, pattern)
            If isDl Then Txt = New Text.RegularExpressions.Regex(pattern).Replace(Txt, "", 1)
            Return Mh.Value
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Builds a ';'-joined summary in the order JpName, Lc, Jm, js, Gj1, Gj3, Gj4, Gj2, skipping
    ''' empty parts.
    ''' </summary>
    Shared Function LjData(ByRef Txt As String) As String

        Dim JpName As String = ""
        Dim Lc As String = ""
        Dim data As String
        Dim pattern As String = "例-(\S+-)?集\d-\d-\d\s*;"
        If Text.RegularExpressions.Regex.IsMatch(Txt, pattern) Then
            ' "例-A-集2-3-4;" gives JpName "A" and Lc "集2-W", and the marker is removed from Txt.
            Dim Mh As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Txt, "例-((?<Suo>\S+)-)?集(?<ji>\d+)-(?<Jm>\d+)-(?<js>\d+)\s*;")
            Txt = New Text.RegularExpressions.Regex(pattern).Replace(Txt, "", 1)
            JpName = Mh.Groups("Suo").Value
            If Mh.Groups("ji").Value <> "" Then
                Lc = "集" & Val(Mh.Groups("ji").Value) & "-W"
            End If
        End If
        If Lc = "" Then
            ' Without a marker, a "集…W…-…" run supplies Lc. Val reads up to the dash, so "集3-W5-x"
            ' gives "集3-W", and "集W5-x" gives "集0-W" since Val("") is 0.
            If Text.RegularExpressions.Regex.IsMatch(Txt, "集(?<ji>\d+-)?W\d+-\S+") Then
                Dim Mh As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Txt, "集(?<ji>\d+-)?W\d+-")

                Lc = "集" & Val(Mh.Groups("ji").Value) & "-W"
            End If
        End If
        ' Jm keeps the leading spaces and '(', and Txt is not shortened here.
        Dim Jm As String = Lname(Txt, False)
        Dim js As New Jiemian(Txt)
        Dim Gj1 As New Gujing(Txt, True)
        Dim Gj2 As New LGjing(Txt, True)
        Dim Gj3 As New GjingP(Txt, False)
        Dim Gj4 As New GjingP(Txt, True)


        data = ""
        data = Jm & If(js.Text <> "", ";" & js.Text, "")
        data &= If(Gj1.Text <> "", ";" & Gj1.Text, "")
        ' Gj4 is added only when Gj3 has text, directly after it.
        data &= If(Gj3.Text <> "", ";" & Gj3.Text & If(Gj4.Text <> "", ";" & Gj4.Text, ""), "")
        data &= If(Gj2.Text <> "", ";" & Gj2.Text, "")
        ' Lc is put in front first and JpName after it, so JpName ends up leading.
        If Lc <> "" Then
            data = Lc & ";" & data
        End If
        If JpName <> "" Then
            data = JpName & ";" & data

        End If
        Return data
    End Function

End Class
