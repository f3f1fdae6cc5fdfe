' Each structure turns a short text code into fields with a regular expression, and read-only
' Text-style properties build the text back from those fields. Constructors and setters take the
' source string ByRef. JJBiao, LAGOUBAO and ZJBiao cut the first match out of the caller's string
' only when isD is set, while LGjing's SetText and SetText1 always do. A caller can therefore peel
' codes off one line by constructing structures in turn. Numeric parts go through Val, which gives
' 0 for empty text, and the renderers treat a zero diameter or count as absent.
Imports System.Text.RegularExpressions
Imports System.Runtime.CompilerServices

<Serializable()> _
Public Structure JJBiao
#Region "变量"
    Public JB1 As String
    Public ZJ1 As Single
    Private mJB2 As String
    Public ZJ2 As Single
    Public SL1, SL2, JJ As Integer
    ''' <summary>
    ''' One shared pattern is used both to test and match here and, with isD, to remove the text, so
    ''' the part matched and the part deleted are the same.
    ''' </summary>
    Private Shared NUM As String = "数料AAA"
#End Region
    ''' <summary>
    ''' 正则表达式 D表示删除字符
    ''' </summary>
    Public Sub New(ByRef txt As String, Optional ByVal isD As Boolean = False)
        ' When nothing matches, every field keeps its default (Nothing or 0), so Text returns "".
        If Regex.IsMatch(txt, NUM) Then
            Dim mch As Match = Regex.Match(txt, NUM)
            Me.JB1 = mch.Groups("200").Value.ToUpper()
            Me.ZJ1 = Val(mch.Groups("201").Value)
            Me.mJB2 = mch.Groups("202").Value.ToUpper()
            Me.ZJ2 = Val(mch.Groups("203").Value)
            Me.JJ = Val(mch.Groups("204").Value)
            Me.SL1 = Val(mch.Groups("205").Value)
            Me.SL2 = Val(mch.Groups("206").Value)
            If isD = True Then
                ' The count argument 1 removes only the first occurrence, so later codes in the
                ' same string stay for the next parser.
                txt = New Regex(NUM).Replace(txt, "", 1)
            End If
        End If
    End Sub
    Public Property JB2() As String
        Set(ByVal value As String)
            ' Stores "" when the value equals JB1 so that only a second code that differs is kept;
            ' setting "A" while JB1 is "A" leaves mJB2 empty.
            If value = "" OrElse JB1 = value Then
                mJB2 = ""
            Else
                mJB2 = value
            End If
        End Set
        Get
            ' Falls back to JB1, so renderers never print an empty second code; with JB1 "A" and
            ' mJB2 "", JB2 reads "A".
            If mJB2 = "" OrElse JB1 = mJB2 Then
                Return JB1
            Else
                Return mJB2
            End If
        End Get
    End Property
    Public ReadOnly Property Text() As String
        Get
            ' A zero first diameter means nothing was parsed, so the whole text is suppressed.
            If ZJ1 = 0 Then
                Return ""
            End If
            If ZJ2 = 0 Then
                ' Single part with the spacing after "-": JB1 "A", ZJ1 12, JJ 100 gives "A12-100".
                Return JB1 & ZJ1 & If(JJ > 0, "-" & JJ, "")
            Else
                ' Two parts joined by "T", with spacing after "/": ZJ2 10 and JB2 falling back to
                ' "A" gives "A12TA10/100".
                Return JB1 & ZJ1 & "T" & JB2 & ZJ2 & If(JJ > 0, "/" & JJ, "")
            End If
        End Get
    End Property
    Public ReadOnly Property Text2() As String
        Get
            If ZJ2 = 0 Then
                ' Like Text but prefixes counts only when positive, and it has no ZJ1 = 0 guard;
                ' SL1 4 gives "4A12-100".
                Return If(SL1 > 0, SL1, "") & JB1 & ZJ1 & If(JJ > 0, "-" & JJ, "")
            Else
                Return If(SL1 > 0, SL1, "") & JB1 & ZJ1 & "T" & If(SL2 > 0, SL2, "") & JB2 & ZJ2 & If(JJ > 0, "/" & JJ, "")
            End If
        End Get
    End Property
    Public ReadOnly Property Text3() As String
        Get
            If JJ > 0 Then
                Return "/" & JJ
            Else
                Return ""
            End If
        End Get
    End Property
    Public ReadOnly Property Text4() As String
        Get
            If ZJ2 = 0 Then
                ' Unlike Text2, SL1 is prefixed even when 0, and the spacing is left out.
                Return SL1 & JB1 & ZJ1
            Else
                Return SL1 & JB1 & ZJ1 & "T" & If(SL2 > 0, SL2, "") & JB2 & ZJ2
            End If
        End Get
    End Property
    Public ReadOnly Property JBZJ_Text1() As String
        Get
            If ZJ1 = 0 Then
                Return ""
            End If
            Return JB1 & ZJ1
        End Get
    End Property
    Public ReadOnly Property JBZJ_Text2() As String
        Get
            ' With no second diameter the second code and diameter repeat the first pair.
            If ZJ2 = 0 Then
                Return JBZJ_Text1
            Else
                Return JB2 & ZJ2
            End If
        End Get
    End Property
End Structure

<Serializable()> _
Public Structure LAGOUBAO
#Region "拉沟包"
    Public JB As String '数料
    Public ZJ As Single '直径
    Public JJ1 As Integer '角里
    Public JJ2 As Integer '角外
    Public M As Boolean '密
    ''' <summary>
    ''' 拉沟包 1矿二矿三(400.468M(2585)
    ''' </summary>
    Public Sub New(ByRef txt As String, Optional ByVal isD As Boolean = False)
        Dim RegStr As String = "数料AA\d+\.?\d?[N|M]?(?:\(\d*\))?"
        ' M is reset before matching so a failed match leaves it False rather than unset.
        M = False
        If Regex.IsMatch(txt, RegStr) Then
            Dim m1 = Regex.Match(txt, RegStr)
            JB = m1.Groups("300").Value.ToUpper() '数料
            ZJ = Val(m1.Groups("301").Value) '直径
            JJ1 = Val(m1.Groups("302").Value.ToUpper) '角
            JJ2 = Val(m1.Groups("303").Value) '角外
            If m1.Groups("304").Value = "M" Then M = True
            ' Same single-occurrence removal as JJBiao, done only when isD is True.
            If isD Then txt = New Regex(RegStr).Replace(txt, "", 1)
        End If
    End Sub
    Public ReadOnly Property Text() As String
        Get
            ' Any missing code, diameter or inner value yields "", and BZ applies the same guard.
            If ZJ = 0 OrElse JJ1 = 0 OrElse JB = "" Then Return ""
            Dim OUT As String = JB & ZJ & "@" & JJ1
            Dim wy As Integer = JJ2
            If wy = 0 Then wy = JJ1

            If M Then
                OUT &= ".M" & wy
            Else
                OUT &= ".N" & wy
            End If
            Return OUT
        End Get
    End Property
    Public ReadOnly Property J2() As Integer
        Get
            ' Same fallback as in Text, exposed for BZ and callers.
            If JJ2 = 0 Then
                Return JJ1
            Else
                Return JJ2
            End If
        End Get
    End Property
    Public ReadOnly Property BZ() As String
        Get
            If ZJ = 0 OrElse JJ1 = 0 OrElse JB = "" Then Return ""
            ' With JJ1 100, J2 100 and M True the result is ".10100M100.".
            Dim rtn As String = ".10" & JJ1
            If M Then
                rtn &= "M" & J2 & "."
            Else
                rtn &= "N" & J2 & "."
            End If
            Return rtn
        End Get
    End Property
#End Region
End Structure

Public Structure ZJBiao
    Public SL1, SL2 As Integer
    Public JB1, JB2 As String
    Public ZJ1, ZJ2 As Single
    ''' <summary>
    ''' 构成柱身主筋的主筋
    ''' </summary>
    Public Sub New(ByRef txt As String, Optional ByVal isD As Boolean = False)
        ' Optional leading digit, letters not starting with T, a diameter, then an optional "T"
        ' second part with its own optional digit.
        Dim s As String = "(?<1>\d|)((?!T)[A-Z]+)(?<2>[\d.]+)(?:T(?<3>\d|)([A-Z]+)(?<4>[\d.]+)|)"
        If Regex.IsMatch(txt, s) Then
            Dim m As Match = Regex.Match(txt, s)
            Me.SL1 = Val(m.Groups("1001").Value)
            Me.SL2 = Val(m.Groups("1002").Value)
            Me.JB1 = m.Groups("1003").Value.ToUpper
            Me.JB2 = m.Groups("1004").Value.ToUpper
            Me.ZJ1 = Val(m.Groups("1005").Value)
            Me.ZJ2 = Val(m.Groups("1006").Value)
            If isD = True Then
                txt = New Regex(s).Replace(txt, "", 1)
            End If
        End If
    End Sub
    Public ReadOnly Property Text() As String
        Get
            If ZJ1 = 0 Then Return ""
            Dim s1 As String = If(SL1 > 0, SL1, "") & JB1 & ZJ1
            ' Without a second diameter only the first part is returned; SL1 2, JB1 "A", ZJ1 20
            ' gives "2A20".
            If ZJ2 = 0 Then Return s1
            s1 &= "T"
            ' SL2 is written only when positive; adding ZJ2 18 and JB2 "B" gives "2A20TB18".
            If SL2 > 0 Then s1 &= SL2
            s1 &= JB2 & ZJ2
            Return s1
        End Get
    End Property
End Structure

''' <summary>
''' 配筋表,h/f
''' </summary>
<Serializable()> _
Public Structure V_V
#Region "变量"
    Public V1 As Integer  'V
    Public V2 As Integer   '/ 
#End Region
    ''' <summary>
    ''' 创建一个V_V函数
    ''' </summary>
    Public Sub New(ByRef txt As String)
        ' Works on a copy, so the caller's txt is never changed despite ByRef.
        Dim s As String = txt
        If Regex.IsMatch(s, "\d+") Then
            Dim m1 As Match = Regex.Match(s, "\d+")  '提取第一个数字
            V1 = Val(m1.Value)
            Dim R As New Regex("\d+")
            ' Removing the first number lets the second search find the next one: "200/150" leaves
            ' "/150", so V1 is 200 and V2 is 150.
            s = R.Replace(s, "", 1)  '替换第一个数字
        End If
        ' Text with no digits leaves both values 0, and Text then reads "0/0".
        If Regex.IsMatch(s, "\d+") Then
            Dim m2 As Match = Regex.Match(s, "\d+")  '提取第二个数字
            V2 = Val(m2.Value)
        End If
    End Sub
    Public ReadOnly Property Text(Optional ByVal isD As Boolean = False) As String
        Get
            Return V1 & "/" & V2
        End Get
    End Property
End Structure

<Serializable()> _
Public Structure Jb_Zj
    Public JB As String '数料
    Public ZJ As Single '直径
    Public Sub New(ByRef txt As String)
        Me.Text = txt
    End Sub
    Public Property Text() As String
        Set(ByVal value As String)
            ' Both fields are cleared first so a value that matches neither pattern leaves the
            ' structure empty.
            JB = ""
            ZJ = 0
            Dim RegStr1 As String = "(\d+(?:\.\d+|))([A-Z]+)"
            Dim RegStr2 As String = "([A-Z]+)(\d+(?:\.\d+|))"
            '如果是钢筋数量在前
            If Regex.IsMatch(value, RegStr1) Then
                Dim m = Regex.Match(value, RegStr1)
                ZJ = Val(m.Groups("1").Value) '直径
                JB = m.Groups("2").Value.ToUpper '数料
                '如果是钢筋数量在后
            ElseIf Regex.IsMatch(value, RegStr2) Then
                Dim m = Regex.Match(value, RegStr2)
                ZJ = Val(m.Groups("2").Value) '直径
                JB = m.Groups("1").Value '数料
            End If
        End Set
        Get
            ' A zero diameter reads back as "", so an unparsed value round-trips to empty text.
            If ZJ > 0 Then
                Return JB & ZJ
            Else
                Return ""
            End If
        End Get
    End Property
End Structure
''' <summary>
''' 构件数量配筋
''' </summary>
<Serializable()> _
Public Structure LGjing
#Region "变量"
    Public Type As String   'JBWJ
    Public Pai As Integer   'LX # P
    Public SL As Integer, JB As String, ZJ As Single
#End Region
    ''' <summary>
    ''' 创建一个GJPJ函数
    ''' </summary>
    Public Sub New(ByRef txt As String, Optional ByVal t As Boolean = False)
        ' A Nothing input leaves every field at its default.
        If txt Is Nothing Then Exit Sub
        If t Then
            SetText1(txt)
        Else
            SetText(txt)
        End If
    End Sub
    Public Shared Operator =(ByVal A As LGjing, ByVal B As _
                          LGjing) As Boolean
        ' Equality looks only at code and diameter; SL, Type and Pai are ignored, so 4A16 equals
        ' 2A16.
        If A.JB = B.JB And A.ZJ = B.ZJ Then Return True
        Return False
    End Operator
    Public Shared Operator <> _
                           (ByVal A As LGjing, ByVal B As LGjing) As Boolean
        ' Defined through = so both operators stay consistent.
        If A = B Then Return False Else Return True
    End Operator

    Public Sub New(ByVal s As Integer, ByVal j As String, ByVal z As Single)
        SL = s
        JB = j
        ZJ = z
    End Sub
    Public Sub New(ByVal s As Integer, ByVal j As String, ByVal z As Single, ByVal ty As String, ByVal p As Integer)
        SL = s
        JB = j
        ZJ = z
        Type = ty
        Pai = p
    End Sub

    Public ReadOnly Property Copy() As Object
        Get
            ' A non-positive count yields Nothing instead of a boxed copy, so callers must check
            ' before unboxing.
            If SL > 0 Then
                Dim a As New LGjing(SL, JB, ZJ, Type, Pai)
                Return a
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public ReadOnly Property Text() As String
        Get
            Dim out As String = ""
            If ZJ > 0 Then
                out = If(SL > 0, SL, "") & JB & ZJ
                ' Types "G" and "1" become a prefix: SL 4, JB "A", ZJ 16, Type "G" gives "G4A16".
                If Type = "G" Or Type = "1" Then
                    out = Type & out
                End If
                ' Type "2" wraps the whole part instead: "(4A16)G".
                If Type = "2" Then
                    out = "(" & out & ")G"
                End If
            End If
            Return out
        End Get
    End Property
    ''' <summary>
    ''' 键筋数量;数料;钢筋直径;倍数(D表示删除)
    ''' </summary>
    Public Sub SetText(ByRef txt As String)
        Dim RegStr As String = "(?:((?:门)?G|\d+)(?=(?:[A-Z]+\d*)))?(?:\((\d+)\)|)((?!G)[A-Z]+)(\d+.?\d*)(?:[G])?(?:\+(\d+)P(\d+))?"
        If Regex.IsMatch(txt, RegStr) Then
            Dim m1 = Regex.Match(txt, RegStr)
            Dim Value As String = m1.Value
            SL = Val(m1.Groups("1002").Value) : JB = m1.Groups("1003").Value.ToUpper : ZJ = Val(m1.Groups("1004").Value)
            ' Type is set only when the leading group is non-empty; otherwise its earlier value is
            ' kept.
            If Not m1.Groups("1001").Value = "" Then Type = "G"
            ' The first match is always removed from the caller's string, with no isD switch.
            txt = New Regex(RegStr).Replace(txt, "", 1)
        End If
    End Sub
    '数料;钢筋直径;根数
    Public Sub SetText1(ByRef txt As String)
        Dim RegStr As String = "(G|1)?(\d+)-((?!G)[A-Z]+)(\d+.?\d*)"
        If Regex.IsMatch(txt, RegStr) Then
            Dim m1 = Regex.Match(txt, RegStr)
            Dim Value As String = m1.Value
            Type = m1.Groups("1001").Value.ToUpper
            SL = Val(m1.Groups("1002").Value)
            JB = m1.Groups("1003").Value.ToUpper
            ZJ = Val(m1.Groups("1004").Value)
            ' Like SetText, this consumes the first match from txt unconditionally.
            txt = New Regex(RegStr).Replace(txt, "", 1)
        End If
    End Sub
    ''' <summary>
    ''' A is a copy of the caller's value, so the left operand keeps its count; SL 5 minus 1 returns
    ''' a value with SL 4.
    ''' </summary>
    Public Shared Operator -(ByVal A As LGjing, ByVal b As Integer) As LGjing
        A.SL -= b
        Return A
    End Operator
End Structure
