Imports System.Text.RegularExpressions

''' <summary>
''' Length formulas such as "35d", "LAP%" or "座宽-2*保护层": numbers, names, + - * / ^ and
''' brackets; a number before a name multiplies it.
''' </summary>
Public Module NumEval
    ''' <summary>Puts the formula in plain form (ASCII signs, no spaces) and refuses one that does not parse.</summary>
    Public Sub Deformation(ByRef s As String)
        If s Is Nothing Then s = ""
        Dim sb As New System.Text.StringBuilder
        For Each c In s
            Select Case c
                Case "×"c : sb.Append("*"c)
                Case "÷"c : sb.Append("/"c)
                Case " "c, "　"c
                Case Else
                    sb.Append(If(AscW(c) >= &HFF01 AndAlso AscW(c) <= &HFF5E, ChrW(AscW(c) - &HFEE0), c))
            End Select
        Next
        s = sb.ToString
        If s <> "" Then Call New Parser(s, Nothing).Run()
    End Sub

    ''' <summary>The formula's value with the names bound in pairs (name, value, ...); other names are 0.</summary>
    Public Function Eval(ByVal expr As String, ByVal ParamArray nv As Object()) As Double
        Dim names As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
        For i = 0 To nv.Length - 2 Step 2
            names(CStr(nv(i))) = Val(nv(i + 1))
        Next
        If String.IsNullOrEmpty(expr) Then Return 0
        Return New Parser(expr, names).Run()
    End Function

    Private Class Parser
        Private ReadOnly S As String, Names As Dictionary(Of String, Double)
        Private P As Integer
        Public Sub New(ByVal s As String, ByVal names As Dictionary(Of String, Double))
            Me.S = s.Replace(" ", "") : Me.Names = names
        End Sub
        Public Function Run() As Double
            Dim v = Sum()
            If P < S.Length Then Throw New ArgumentException("公式：" & S)
            Return v
        End Function
        Private Function Peek() As Char
            Return If(P < S.Length, S(P), ChrW(0))
        End Function
        Private Function Sum() As Double
            Dim v = Product()
            While Peek() = "+"c OrElse Peek() = "-"c
                P += 1
                If S(P - 1) = "+"c Then v += Product() Else v -= Product()
            End While
            Return v
        End Function
        Private Function Product() As Double
            Dim v = Power()
            While Peek() = "*"c OrElse Peek() = "/"c
                P += 1
                If S(P - 1) = "*"c Then v *= Power() Else v /= Power()
            End While
            Return v
        End Function
        Private Function Power() As Double
            Dim v = Unit()
            If Peek() = "^"c Then P += 1 : v = v ^ Power()
            Return v
        End Function
        Private Function Unit() As Double
            If Peek() = "-"c Then P += 1 : Return -Unit()
            If Peek() = "("c Then
                P += 1
                Dim v = Sum()
                If Peek() <> ")"c Then Throw New ArgumentException("公式：" & S)
                P += 1
                Return Factor(v)
            End If
            Dim m = Regex.Match(S.Substring(P), "^\d+(\.\d+)?")
            If m.Success Then
                P += m.Length
                Return Factor(Val(m.Value))
            End If
            Return Factor(1)
        End Function
        ''' <summary>v times the name that follows, if one does.</summary>
        Private Function Factor(ByVal v As Double) As Double
            Dim m = Regex.Match(S.Substring(P), "^[^\d+\-*/^()\.][^+\-*/^()]*")
            If Not m.Success Then
                If P = 0 OrElse Not (Char.IsDigit(S(P - 1)) OrElse S(P - 1) = ")"c) Then Throw New ArgumentException("公式：" & S)
                Return v
            End If
            P += m.Length
            Dim x As Double = 0
            If Names IsNot Nothing Then Names.TryGetValue(m.Value, x)
            Return v * x
        End Function
    End Class
End Module

''' <summary>Splitting of composite setting texts.</summary>
Public Class E_Format
    ''' <summary>At most n parts of v split on sep; Nothing for no text.</summary>
    Public Shared Function GetValue(ByVal v As String, ByVal sep As String, ByVal n As Integer) As String()
        If String.IsNullOrEmpty(v) Then Return Nothing
        Return v.Split(New String() {sep}, n, StringSplitOptions.None)
    End Function
End Class

''' <summary>Patterns of the rebar notations.</summary>
Public Class RegexString
    ''' <summary>A vertical bar: grade and diameter, extra text, "/" a second grade and diameter, "@" spacing, then a note.</summary>
    Public Const Num1 As String = "(?<JBzj>[A-Za-z]\d+)(?<SPJ>[^/@\s]*)(/(?<TLC>[A-Za-z]*)(?<BLC>\d+))?@(?<JJ>\d+)\s*(?<YFLJ>\S*)"
End Class
