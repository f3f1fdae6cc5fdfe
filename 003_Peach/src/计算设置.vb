' Exposes the basic settings in a property grid, with each property reading and writing a text
' entry under section 基本 through Settin. Setters normalize or filter input before storing it: the
' X and Y spacing entries are reparsed into letter, diameter and @spacing, the cover value is
' range-checked, and the two switches are stored as 1 or 0.
Imports System.ComponentModel
Public Class 计算设置

    Public Enum DrBoolean
        不绘制 = 0
        绘制 = 1
    End Enum
    Public Enum JSBoolean
        不缩减 = 0
        缩减 = 1
    End Enum
    <CategoryAttribute("基本"), DisplayName("编号")>
    Public Property BHao() As String
        Get
            Return Settin("基本", "BHao")
        End Get
        Set(ByVal value As String)
            Settin("基本", "BHao") = value.Trim
        End Set
    End Property
    <CategoryAttribute("基本"), DisplayName("X向")>
    Public Property JJX() As String
        Get
            Return Settin("基本", "JJX")
        End Get
        Set(ByVal v As String)
            ' JJBiao parses the input. Only a result with both a diameter and a spacing is stored,
            ' rebuilt in a form such as C10@200; anything else clears the entry.
            Dim s = New JJBiao(v, True)
            If s.ZJ1 > 0 And s.JJ > 0 Then
                Settin("基本", "JJX") = s.JB1 & s.ZJ1 & "@" & s.JJ
            Else
                Settin("基本", "JJX") = ""
            End If
        End Set
    End Property
    <CategoryAttribute("基本"), DisplayName("Y向")>
    Public Property JJY() As String
        Get
            Return Settin("基本", "JJY")
        End Get
        Set(ByVal v As String)
            ' Same normalization as JJX, applied to the Y direction entry.
            Dim s = New JJBiao(v, True)
            If s.ZJ1 > 0 And s.JJ > 0 Then
                Settin("基本", "JJY") = s.JB1 & s.ZJ1 & "@" & s.JJ
            Else
                Settin("基本", "JJY") = ""
            End If
        End Set
    End Property
    <CategoryAttribute("基本"), DisplayName("弯钩")>
    Public Property WG() As String
        Get
            Return Settin("基本", "WG")
        End Get
        Set(ByVal value As String)
            NumEval.Deformation(value)
            Settin("基本", "WG") = value.ToLower
        End Set
    End Property
    <CategoryAttribute("基本"), DisplayName("保护层")>
    Public Property BFC() As Integer
        Get
            ' Val gives 0 for a missing or non-numeric entry.
            Return Val(Settin("基本", "BFC1"))
        End Get
        Set(ByVal value As Integer)
            ' A value outside 0 to 500 is ignored and the stored value is kept.
            If value >= 0 And value <= 500 Then Settin("基本", "BFC1") = value
        End Set
    End Property

    <CategoryAttribute("基本"), DisplayName("缩减")>
    Public Property isSuo() As JSBoolean
        Get
            ' Any non-zero stored number reads as 缩减, although the setter only ever writes 1 or 0.
            Dim i = Val(Settin("基本", "isSuo"))
            If i Then
                Return JSBoolean.缩减
            Else
                Return JSBoolean.不缩减
            End If
        End Get
        Set(ByVal Value As JSBoolean)
            If Value = JSBoolean.缩减 Then
                Settin("基本", "isSuo") = 1
            Else
                Settin("基本", "isSuo") = 0
            End If
        End Set
    End Property

    <CategoryAttribute("基本"), DisplayName("布筋线")>
    Public Property isDraw() As DrBoolean
        Get
            ' As with isSuo, any non-zero stored number reads as 绘制.
            Dim i = Val(Settin("基本", "isDraw"))
            If i Then
                Return DrBoolean.绘制
            Else
                Return DrBoolean.不绘制
            End If
        End Get
        Set(ByVal Value As DrBoolean)
            If Value = DrBoolean.绘制 Then
                Settin("基本", "isDraw") = 1
            Else
                Settin("基本", "isDraw") = 0
            End If
        End Set
    End Property
End Class
