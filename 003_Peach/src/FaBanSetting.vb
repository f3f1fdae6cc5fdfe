' Exposes drawing settings as properties for a property grid, reading and writing each value
' through Settin by section and key. The hook properties offer a dropdown from FaBanJin_WanGou,
' and each accepted hook value is added to that converter's shared list so it is offered again.
' Enum choices are stored as 0 or 1 and read back with Val, so each enum's member order must match
' what its setter writes.
Imports System.ComponentModel

Public Class FaBanSetting_2

    <Editor(GetType(WanGou_Editor), GetType(Drawing.Design.UITypeEditor))> _
    <TypeConverter(GetType(FaBanJin_WanGou))> _
    <DisplayName("左弯钩")> _
    Public Property LWG() As String
        Get
            Return Settin("框图设置", "左弯钩", "")
        End Get
        Set(ByVal value As String)
            ' GetDanPot runs on the value before it is stored, and AddText runs only after it is
            ' stored.
            GetDanPot(value)
            Settin("框图设置", "左弯钩") = value
            FaBanJin_WanGou.AddText(value)
        End Set
    End Property
    <Editor(GetType(WanGou_Editor), GetType(Drawing.Design.UITypeEditor))> _
    <TypeConverter(GetType(FaBanJin_WanGou))> _
    <DisplayName("右弯钩")> _
    Public Property RWG() As String
        Get
            Return Settin("框图设置", "右弯钩", "")
        End Get
        Set(ByVal value As String)
            GetDanPot(value)
            Settin("框图设置", "右弯钩") = value
            FaBanJin_WanGou.AddText(value)
        End Set
    End Property
    Enum WGMOD
        按自身
        按指定
    End Enum
    <DisplayName("弯钩模式")> _
    Property WGSET() As WGMOD
        Get
            ' Val of a missing or empty value gives 0, which maps to 按自身.
            Return Val(Settin("系统设置", "弯钩模式", ""))
        End Get
        Set(ByVal value As WGMOD)
            Settin("系统设置", "弯钩模式") = If(value = WGMOD.按自身, 0, 1)
        End Set
    End Property
    <DisplayName("接头类型")> _
    Property JTY() As 接头类型
        Get
            Return Val(Settin("框图设置", "接头类型", ""))
        End Get
        Set(ByVal value As 接头类型)
            Settin("框图设置", "接头类型") = value
        End Set
    End Property
    <DisplayName("接头长度")> _
    Property JTC() As String
        Get
            Dim Tmp As String = Settin("框图设置", "接头长度", "40")
            ' An empty stored value is shown as "0" rather than blank.
            If Tmp = "" Then Return "0"
            Return Tmp
        End Get
        Set(ByVal value As String)
            Deformation(value)
            Settin("框图设置", "接头长度") = value
        End Set
    End Property
    <DisplayName("原材长度")>
    <TypeConverter(GetType(Converter_YuanCai))>
    <RefreshProperties(RefreshProperties.None)>
    Property YCC() As Integer
        Get
            Dim Tmp As String = Settin("系统设置", "原材长度", "12000")
            ' The string "12000" converts implicitly to Integer for the return.
            If Tmp = "" Then Return "12000"
            Return CInt(Tmp)
        End Get
        Set(ByVal value As Integer)
            ' Lengths of 1000 or less are ignored, so the stored length is left unchanged.
            If value <= 1000 Then Exit Property
            Settin("系统设置", "原材长度") = value
        End Set
    End Property

    Enum WGMOD2
        合并
        不合并
    End Enum
    <DisplayName("缩尺处理")> _
    Public Property SUOCI() As WGMOD2
        Get
            Return Val(Settin("系统设置", "缩尺处理", ""))
        End Get
        Set(ByVal value As WGMOD2)
            Settin("系统设置", "缩尺处理") = If(value = WGMOD2.合并, 0, 1)
        End Set
    End Property
    Enum WGMOD3
        删除
        不删除
    End Enum
    <DisplayName("网格线")>
    Public Property WANG() As WGMOD3
        Get
            ' The default "0" makes an unset value read as 删除.
            Return Val(Settin("系统设置", "删除", "0"))
        End Get
        Set(ByVal value As WGMOD3)
            Settin("系统设置", "删除") = If(value = WGMOD3.删除, 0, 1)
        End Set
    End Property
End Class

Public Class FaBanSetting_3
    <Editor(GetType(WanGou_Editor), GetType(Drawing.Design.UITypeEditor))> _
    <TypeConverter(GetType(FaBanJin_WanGou))> _
    <DisplayName("弯钩")> _
    Public Property WG() As String
        Get
            Return Settin("框图设置", "弯钩", "")
        End Get
        Set(ByVal value As String)
            GetDanPot(value)
            Settin("框图设置", "弯钩") = value
            FaBanJin_WanGou.AddText(value)
        End Set
    End Property
    <DisplayName("延伸")> _
    Public Property YanShen As Integer
        Get
            Return Val(Settin("框图设置", "延伸", ""))
        End Get
        Set(value As Integer)
            Settin("框图设置", "延伸") = value
        End Set
    End Property
End Class
Public Class FaBanJin_WanGou
    Inherits StringConverter
    ''' <summary>
    ''' Held in one Shared array, so every grid using this converter sees the same list. The first
    ''' five entries never move, and added values go in from index 5.
    ''' </summary>
    Private Shared TextS As String() = {"大半圆", "小半圆", "大斜弯", "小斜弯", "3-16.4"}
    ''' <summary>
    ''' Only the dropdown is enabled here; exclusivity is left at the StringConverter default, so
    ''' typed values are still accepted.
    ''' </summary>
    Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function
    Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
        Return New StandardValuesCollection(TextS)
    End Function
    Shared Sub AddText(ByVal txt As String)
        If String.IsNullOrEmpty(txt) Then Exit Sub
        If TextS.Contains(txt) Then Exit Sub
        ' For example, with five entries c starts at 4, the array grows to 6, c becomes 5, the
        ' loop is skipped and the new text lands at index 5. The next add grows the array to 7 and
        ' shifts the older text to index 6.
        Dim c = TextS.Length - 1
        ' The list stops growing at 16 entries. After that, each add drops the entry at index 15,
        ' which keeps at most eleven added values, newest first.
        If TextS.Length < 16 Then
            Array.Resize(TextS, TextS.Length + 1)
            c += 1
        End If
        For I = c To 6 Step -1
            TextS(I) = TextS(I - 1)
        Next
        TextS(5) = txt
    End Sub
End Class
