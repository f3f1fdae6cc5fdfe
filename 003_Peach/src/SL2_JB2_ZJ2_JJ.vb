' Parses, stores and re-prints a compact text item of the form count[/count2][(a/b)] letter
' diameter[/[count2][letter]diameter2][@spacing], keeping each part in small packed fields. Text
' comes in through the String constructor, the widening conversion or Format, which fill the
' fields from the regex groups. ToString and the GetText functions rebuild text from the
' properties. Write and the BitStream constructor move the raw fields in a fixed order. Fen2
' splits one value into two single-diameter values.
Imports System.Text.RegularExpressions
Public Structure SL2_JB2_ZJ2_JJ

    ''' <summary>
    ''' The pattern is not anchored, so Match takes the first fitting run anywhere in the text.
    ''' Every part except the first letter and diameter is optional, and diameters may end in .5.
    ''' The sl2 and sl22 groups each appear in two places, and a group's Value is its last capture.
    ''' </summary>
    Private Shared NUM As String = "(?<sl1>\d*)(\/(?<sl2>\d+))?(\((?<sl11>\d*)\/(?<sl22>\d+)\)|)((?<JB>[a-zA-Z])(?<ZJ1>\d+(\.5)?))(\/((?<sl2>\d+)(\((?<sl22>\d+)\))?(?=[a-zA-Z]))?(?<JB1>[a-zA-Z])?(?<ZJ2>\d+(\.5)?))?(@(?<jj>\d+))?"
    Sub New(ByVal txt As String)
        _SL1 = 0
        _SL2 = 0
        _SL11 = 0
        _SL22 = 0
        _JB = 0
        _ZJ1 = 0
        _ZJ2 = 0
        _JJ = 0
        ' Fields are zeroed first, so text that Format rejects leaves an all-zero value: ZJ1 is 0
        ' and every text form is empty.
        Dim n = Format(txt)
        If Not n.HasValue Then Exit Sub
        Me._SL1 = n.Value._SL1
        Me._SL2 = n.Value._SL2
        Me._SL11 = n.Value._SL11
        Me._SL22 = n.Value._SL22
        Me._JB = n.Value._JB
        Me._ZJ1 = n.Value._ZJ1
        Me._ZJ2 = n.Value._ZJ2
        Me._JJ = n.Value._JJ
    End Sub

    ''' <summary>
    ''' Returns Nothing for null, empty or non-matching text. A group that captured nothing gives
    ''' Val 0, so missing parts stay zero. With del set, the first match is cut out of v, and the
    ''' caller sees this through ByRef.
    ''' </summary>
    Public Shared Function Format(ByRef v As String, Optional del As Boolean = False) As SL2_JB2_ZJ2_JJ?
        If String.IsNullOrEmpty(v) Then Return Nothing
        If Regex.IsMatch(v, NUM) Then
            Dim s As Match = Regex.Match(v, NUM)
            Dim dsdb1 As New SL2_JB2_ZJ2_JJ
            dsdb1.SL1 = Val(s.Groups("sl1").Value)
            dsdb1.SL2 = Val(s.Groups("sl2").Value)
            dsdb1.SL11 = Val(s.Groups("sl11").Value)
            dsdb1.SL22 = Val(s.Groups("sl22").Value)
            If s.Groups("JB").Value <> "" Then
                dsdb1.JB1 = s.Groups("JB").Value.ToUpper.Chars(0)
            End If
            If s.Groups("JB1").Value <> "" Then
                dsdb1.JB2 = s.Groups("JB1").Value.ToUpper.Chars(0)
            End If
            dsdb1.ZJ1 = Val(s.Groups("ZJ1").Value)
            dsdb1.ZJ2 = Val(s.Groups("ZJ2").Value)
            dsdb1.JJ = Val(s.Groups("jj").Value)
            If del Then v = New Regex(NUM).Replace(v, "", 1)
            Return dsdb1
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Counts are held as UInt16 behind Integer properties, so the stored range is 0 to 65535.
    ''' </summary>
    Private _SL1 As UInt16
    Public Property SL1() As Integer
        Get
            Return _SL1
        End Get
        Set(ByVal value As Integer)
            _SL1 = value
        End Set
    End Property
    Private _SL2 As UInt16
    Public Property SL2() As Integer
        Get
            Return _SL2
        End Get
        Set(ByVal value As Integer)
            _SL2 = value
        End Set
    End Property
    Private _SL11 As UInt16
    Public Property SL11() As Integer
        Get
            ' The bracketed count is reported only alongside a main count; when SL1 is 0 this
            ' reads 0 whatever was stored.
            If SL1 < 1 Then Return 0
            Return _SL11
        End Get
        Set(ByVal value As Integer)
            _SL11 = value
        End Set
    End Property
    Private _SL22 As UInt16

    Public Property SL22() As Integer
        Get
            ' As with SL11, the bracketed second count reads 0 unless SL2 is set.
            If SL2 < 1 Then Return 0
            Return _SL22
        End Get
        Set(ByVal value As Integer)
            _SL22 = value
        End Set
    End Property

    ''' <summary>
    ''' Holds both letters in one byte: the low four bits for JB1 and the high four bits for JB2.
    ''' </summary>
    Private _JB As Byte

    Public Property JB1() As Char
        Get
            ' Only the low four bits of the character code are kept, and Chr(64 + n) rebuilds the
            ' letter. For example, C (67, low bits 3) reads back as C. An empty nibble reads as A.
            Dim i = _JB And &HF
            If i = 0 Then i = 1
            Return Chr(64 + i).ToString
        End Get
        Set(ByVal value As Char)
            Dim i = AscW(value)
            ' Masking keeps the other nibble, so JB1 and JB2 can be set independently.
            _JB = (_JB And &HF0) Or (i And &HF)
        End Set
    End Property

    Public Property JB2() As Char
        Get
            Dim i = (_JB And &HF0) >> 4
            ' With no second letter stored, JB2 equals JB1, which lets ToString and GetText4 leave
            ' out a repeated letter.
            If i = 0 Then Return JB1
            Return Chr(64 + i).ToString
        End Get
        Set(ByVal value As Char)
            Dim i = AscW(value)
            _JB = (_JB And &HF) Or ((i And &HF) << 4)
        End Set
    End Property

    ''' <summary>
    ''' The low seven bits hold the whole part of the diameter and bit 7 flags an extra half.
    ''' </summary>
    Private _ZJ1 As Byte
    Public Property ZJ1() As Single
        Get
            Dim f As Single = _ZJ1 And &H7F
            ' A zero whole part reads as 0 even when the half flag is set, so 0 always means no
            ' diameter.
            If f = 0 Then Return 0
            If _ZJ1 And &H80 Then
                f += 0.5
            End If
            Return f

        End Get
        Set(ByVal v As Single)
            ' The fraction decides the half flag. For example, 12.5 stores 12 Or &H80 = &H8C and
            ' reads back 12.5, while 12.3 has a fraction of 0.4 or less and reads back 12.
            Dim i As Single = Math.Truncate(v)
            v -= i
            _ZJ1 = (CByte(i) And &H7F)
            If v > 0.4F Then
                _ZJ1 = _ZJ1 Or &H80
            End If
        End Set
    End Property

    Private _ZJ2 As Byte
    Public Property ZJ2() As Single
        Get
            Dim f As Single = _ZJ2 And &H7F
            If f = 0 Then Return 0

            If _ZJ2 And &H80 Then
                f += 0.5F
            End If
            Return f

        End Get
        Set(ByVal v As Single)
            Dim i As Single = Math.Truncate(v)
            v -= i
            _ZJ2 = (CByte(i) And &H7F)
            If v > 0.4F Then
                _ZJ2 = _ZJ2 Or &H80
            End If
        End Set
    End Property
    ''' <summary>
    ''' Works like ZJ2, but a missing second diameter reports ZJ1, so callers always get a usable
    ''' diameter.
    ''' </summary>
    ReadOnly Property GetZJ2() As Single
        Get
            Dim f As Single = _ZJ2 And &H7F
            If f = 0 Then Return ZJ1
            If _ZJ2 And &H80 Then
                f += 0.5F
            End If
            Return f
        End Get
    End Property
    Private _JJ As UShort
    Public Property JJ() As Integer
        Get
            Return _JJ
        End Get
        Set(ByVal value As Integer)
            _JJ = value
        End Set
    End Property
    Public Overrides Function ToString() As String
        ' Example: SL1 2, letter C, ZJ1 12, ZJ2 14, with no second count, no second letter and JJ
        ' 0, gives 2C12/14. A second letter is printed when it differs, and also after a second
        ' count, because the pattern's lookahead requires a letter there.
        If ZJ1 = 0 Then Return ""
        Dim ss = If(SL1 > 0, SL1.ToString, "")
        If SL11 > 0 AndAlso SL11 > 0 Then
            ss = ss & "(" & SL11 & ")"
        End If
        ss = ss & JB1 & ZJ1
        If ZJ2 > 0 Then
            ss = ss & "/"
            If SL2 > 0 Then ss = ss & SL2
            If SL2 > 0 AndAlso SL22 > 0 Then ss = ss & "(" & SL22 & ")"
            If SL2 > 0 OrElse JB1 <> JB2 Then ss = ss & JB2
            ss = ss & ZJ2
        End If
        If JJ > 0 Then ss = ss & "@" & JJ
        Return ss
    End Function
    Public Function GetText1() As String
        If ZJ1 = 0 Then Return ""
        Dim ss = If(SL1 > 0, SL1.ToString, "")
        If SL11 > 0 AndAlso SL11 > 0 Then
            ss = ss & "(" & SL11 & ")"
        End If
        ss = ss & JB1 & ZJ1
        If ZJ2 > 0 Then
            ss = ss & "/"
            If SL2 > 0 Then ss = ss & SL2
            If SL2 > 0 AndAlso SL22 > 0 Then ss = ss & "(" & SL22 & ")"
            If SL2 > 0 OrElse JB1 <> JB2 Then ss = ss & JB2
            ss = ss & ZJ2
        End If
        Return ss
    End Function
    Public Function GetText2() As String
        Return If(JJ > 0, "@" & JJ, "")
    End Function
    ''' <summary>
    ''' Needs both a diameter and a spacing, giving for example C10@200; counts and the second
    ''' diameter are left out.
    ''' </summary>
    Public Function GetText3() As String
        If ZJ1 = 0 OrElse JJ = 0 Then Return ""
        Return JB1 & ZJ1 & "@" & JJ
    End Function
    ''' <summary>
    ''' Counts and spacing are dropped. The second diameter appears only when its raw byte or its
    ''' letter differs from the first, so C12/12 prints as C12.
    ''' </summary>
    Public Function GetText4() As String
        If ZJ1 = 0 Then Return ""
        Dim ss = JB1 & ZJ1
        If ZJ2 > 0 Then
            If _ZJ2 <> _ZJ1 OrElse JB2 <> JB1 Then
                ss = ss & "/"
                If JB2 <> JB1 Then ss = ss & JB2
                ss = ss & ZJ2
            End If

        End If
        Return ss
    End Function
    ''' <summary>
    ''' True when there is no whole first diameter, or when neither a count nor a spacing is set;
    ''' Fen2 refuses to split such values.
    ''' </summary>
    Function isErr() As Boolean
        If _ZJ1 And &H7F Then
            If SL1 = 0 AndAlso JJ = 0 Then
                Return True
            End If
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' The field order must match the BitStream constructor. SL11 and SL22 are not written, so a
    ''' value read back has them as zero.
    ''' </summary>
    Public Sub Write(ByVal f As BitStream)
        f.WUI16(SL1)
        f.WUI16(SL2)
        f.WriteByte(_JB)
        f.WriteByte(_ZJ1)
        f.WriteByte(_ZJ2)
        f.WUI16(_JJ)
    End Sub
    Sub New(ByVal f As BitStream)
        _SL1 = f.RUI16
        _SL2 = f.RUI16
        _JB = f.ReadByte
        _ZJ1 = f.ReadByte
        _ZJ2 = f.ReadByte
        _JJ = f.RUI16
    End Sub
    Public Shared Widening Operator CType(ByVal p As String) As SL2_JB2_ZJ2_JJ
        Return New SL2_JB2_ZJ2_JJ(p)
    End Operator
    ''' <summary>
    ''' Compares raw bytes including the half flag, so 12 and 12.5 count as two diameters, while an
    ''' equal second diameter counts as one.
    ''' </summary>
    Public ReadOnly Property IsTwoZJ() As Boolean
        Get
            Return _ZJ2 <> 0 And Me._ZJ1 <> Me._ZJ2
        End Get
    End Property

    Public ReadOnly Property IsTwoSL() As Boolean
        Get
            Return _SL2 > 0
        End Get
    End Property
    ''' <summary>
    ''' Returns two single-diameter values with bracketed counts cleared. With two counts and two
    ''' diameters, each half takes its own count, letter and diameter. With one count, a count above
    ''' 1 is passed to FenInteger together with both halves' SL1. Two counts with one diameter, or a
    ''' value isErr rejects, return Nothing.
    ''' </summary>
    Function Fen2() As SL2_JB2_ZJ2_JJ()

        If isErr() Then Return Nothing
        Dim s, ss As SL2_JB2_ZJ2_JJ
        ' Structures copy on assignment, so s and ss start as independent copies of Me.
        s = Me
        ss = Me
        s._SL11 = 0 : s._SL22 = 0
        ss._SL11 = 0 : ss._SL22 = 0

        If IsTwoSL AndAlso IsTwoZJ Then
            s._SL2 = 0 : s._ZJ2 = 0
            ss._SL2 = 0 : ss._ZJ2 = 0
            ' JB2 falls back to JB1, so ss keeps the first letter when no second letter was
            ' stored.
            ss.JB1 = JB2
            ss._SL1 = _SL2
            ss._ZJ1 = _ZJ2
        ElseIf Not IsTwoSL AndAlso IsTwoZJ Then
            s._ZJ2 = 0
            ss._ZJ2 = 0
            ss.JB1 = JB2
            ss._ZJ1 = _ZJ2
            ' A count of 0 or 1 is not split, so both halves keep it.
            If SL1 > 1 Then
                FenInteger(SL1, s.SL1, ss.SL1)
            End If
        ElseIf Not IsTwoSL AndAlso Not IsTwoZJ Then
            If SL1 > 1 Then FenInteger(SL1, s.SL1, ss.SL1)
        Else
            Return Nothing
        End If
        Dim zf(1) As SL2_JB2_ZJ2_JJ
        zf(0) = s
        zf(1) = ss
        Return zf
    End Function

End Structure
