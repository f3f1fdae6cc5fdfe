' Holds the tool's settings for editing in a property grid, where the DisplayName, Category,
' Editor and TypeConverter attributes decide how each entry is shown and edited. Most properties
' read and write Settin under the "工具" section, with a default for each key. Rounding uses
' My.Settings instead. Several setters run a parsing call on the new value before storing it, so
' input that makes that call throw is not saved. Others silently drop values outside a range.
Imports System.ComponentModel

<Serializable()> Public Class 工具设置
    Sub New()
        WanList = New List(Of String)
        BaoList = New List(Of String)
    End Sub
    Public WanList As List(Of String)
    Public BaoList As List(Of String)
    ''' <summary>
    ''' Trims the text and adds it to WanList only if it is non-empty, gives a nonzero number under
    ''' Val and is not already listed. For example, " 135 " is added as "135", while "abc" or "0"
    ''' gives Val 0 and is dropped.
    ''' </summary>
    Sub AddWan(ByVal S As String)
        S = S.Trim
        If S = "" Then Exit Sub
        If Val(S) = 0 Then Exit Sub
        If WanList.Contains(S) Then Exit Sub
        WanList.Add(S)
    End Sub
    <DisplayName("编号")> <Category("基本")> _
    Public Property BHao As String
        Get
            Return Settin("工具", "编号")
        End Get
        Set(ByVal value As String)
            Settin("工具", "编号") = value.Trim
        End Set
    End Property
    <DisplayName("规格间距")> <Category("基本")> _
    <Editor(GetType(PropertyEditor), GetType(Drawing.Design.UITypeEditor))> _
    Public Property JJB As String
        Get
            Return Settin("工具", "规格", "14@150")
        End Get
        Set(ByVal value As String)
            ' The stored text is JJBiao's Text2 rather than the raw input, so the getter may later
            ' return something different from what was typed.
            Dim J = New JJBiao(value)
            Settin("工具", "规格") = J.Text2
        End Set
    End Property

    <Editor(GetType(WanGou_Editor), GetType(Drawing.Design.UITypeEditor)), Category("基本")> _
    <DisplayName("左弯钩")> <TypeConverter(GetType(FaBanJin_WanGou))> _
    Public Property LWG As String
        Get
            Return Settin("工具", "左弯钩")
        End Get
        Set(ByVal value As String)
            ' Called only as a check, since its result is discarded; the store below runs only if
            ' this call returns normally.
            CalSteelLine.GetDanPot(value)
            Settin("工具", "左弯钩") = value
            FaBanJin_WanGou.AddText(value)
        End Set
    End Property
    <DisplayName("右弯钩")> <Editor(GetType(WanGou_Editor), GetType(Drawing.Design.UITypeEditor))> _
    <TypeConverter(GetType(FaBanJin_WanGou))> <Category("基本")> _
    Public Property RWG As String
        Get
            Return Settin("工具", "右弯钩")
        End Get
        Set(ByVal value As String)
            CalSteelLine.GetDanPot(value)
            Settin("工具", "右弯钩") = value.Trim
            FaBanJin_WanGou.AddText(value)
        End Set
    End Property
    <DisplayName("字高")> <Category("其它")>
    Public Property TH As Integer
        Get
            Return Val(Settin("工具", "字高", 350))
        End Get
        Set(ByVal value As Integer)
            Settin("工具", "字高") = value
        End Set
    End Property
    ''' <summary>
    '''  一般用于剪力墙连梁箍筋距柱边的距离
    ''' </summary>
    <DisplayName("起步距")> <Category("其它")> _
    Public Property QBL As Integer
        Get
            Return Val(Settin("工具", "起步距", 50))
        End Get
        Set(ByVal value As Integer)
            Settin("工具", "起步距") = value
        End Set
    End Property
    <DisplayName("保护层")> <Category("其它")> _
    Public Property BFC As String
        Get
            Return Settin("工具", "保护层厚度", "A(30)")
        End Get
        Set(ByVal value As String)
            Settin("工具", "保护层厚度") = value
            ' BaoList gains each distinct trimmed value, while the setting itself keeps the
            ' untrimmed text.
            If Not BaoList.Contains(value.Trim) Then BaoList.Add(value.Trim)
        End Set
    End Property
    <DisplayName("接头类型")> <Category("接头")> _
    Public Property 接头类型 As 接头类型
        Get
            Return Val(Settin("工具", "接头类型"))
        End Get
        Set(ByVal value As 接头类型)
            Settin("工具", "接头类型") = value
        End Set
    End Property

    <DisplayName("接头长度"), Category("接头")> Public Property 接头长度 As String
        Get
            Return Settin("工具", "接头长度", "h-a-b-c")
        End Get
        Set(ByVal value As String)
            ' Evaluated only so that a value NumEval.Deformation rejects throws before being
            ' stored; the result itself is discarded.
            NumEval.Deformation(value)
            Settin("工具", "接头长度") = value
        End Set
    End Property

    <DisplayName("原材长度"), Category("接头")> _
    <RefreshProperties(RefreshProperties.None)> _
    <TypeConverter(GetType(Converter_YuanCai))> _
    Public Property 原材长度 As Integer
        Get
            Return Val(Settin("工具", "原材长度", 9000))
        End Get
        Set(ByVal value As Integer)
            ' Lengths of 1000 or less are ignored without error, so setting 800 leaves the
            ' previous value, or the default 9000 if none was stored.
            If value > 1000 Then Settin("工具", "原材长度") = value
        End Set
    End Property

    <DisplayName("伸入支座"), Category("异形板")> _
    Public Property 伸入支座 As String
        Get
            Return Settin("工具", "异形板伸入支座", "座宽-2*保护层")
        End Get
        Set(ByVal value As String)
            NumEval.Deformation(value)
            Settin("工具", "异形板伸入支座") = value
        End Set
    End Property

#Region "墙"
    <DisplayName("墙高"), Category("墙")> _
    Public Property QH As Integer
        Get
            Return Val(Settin("工具", "墙高"))
        End Get
        Set(ByVal value As Integer)
            Settin("工具", "墙高") = value
        End Set
    End Property

    <DisplayName("排数"), Category("墙")> _
    Public Property Pai As Integer
        Get
            Return Val(Settin("工具", "排数"))
        End Get
        Set(ByVal value As Integer)
            ' Only 2 or 3 are stored; setting 1 or 4 leaves the old value.
            If value > 1 And value < 4 Then Settin("工具", "排数") = value
        End Set
    End Property
#End Region
    <DisplayName("根数舍入"), Category("公共设置")> _
    Public Property Rounding As Single
        Get
            Return My.Settings.Quantity
        End Get
        Set(ByVal value As Single)
            ' Accepts 0 to 1 inclusive and saves the application settings at once; for example,
            ' 0.5 is kept and 1.2 is ignored.
            If value >= 0 And value <= 1 Then
                My.Settings.Quantity = value
                My.Settings.Save()
            End If
        End Set
    End Property
End Class
