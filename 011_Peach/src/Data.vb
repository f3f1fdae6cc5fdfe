' Holds the tool's drawing options as a serializable object, with Category and DisplayName
' attributes on each property for display in a property grid. Nearly every property reads and
' writes text through Settin(section, key) and, where given, a default value, so the values are
' not kept in fields of this class. Some setters pass the value through JJBiao,
' CalSteelLine.GetDanPot or NumEval.Deformation before storing it, or drop out-of-range input.
' WanList and BaoList gather distinct entered values, and Rounding alone lives in My.Settings.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Linq

<Serializable> _
Public Class 工具设置

	''' <summary>
	''' Holds distinct trimmed hook texts accepted by AddWan.
	''' </summary>
	Public WanList As New List(Of String)
	''' <summary>
	''' Gets each distinct trimmed value assigned to BFC.
	''' </summary>
	Public BaoList As New List(Of String)

#Region "弯勾，保护层控件"
	''' <summary>
	''' Trims first, so " 5" and "5" count as one entry; text that is empty or that Val reads as 0,
	''' such as "0" or "abc", is dropped, while "5x" is kept because Val gives 5.
	''' </summary>
	Public Sub AddWan(S As String)

		S = S.Trim
		If S = "" Then Return
		If Val(S) = 0 Then Return

		If Not WanList.Contains(S) Then
			WanList.Add(S)
		End If
	End Sub
#End Region

#Region "基本设置"
	<Category("基本")>
	<DisplayName("编号")>
	Public Property BHao As String
		Get
			Return Settin("Statistic", "BHao")
		End Get
		Set(value As String)
			Settin("Statistic", "BHao") = value.Trim
		End Set
	End Property

	<Category("基本")>
	<DisplayName("规格间距")>
	<Editor(GetType(PropertyEditor), GetType(Drawing.Design.UITypeEditor))>
	Public Property JJB As String
		Get
			Return Settin("Statistic", "JJB", "B8@200")
		End Get
		Set(value As String)

			' Stores the Text2 form built by JJBiao rather than the raw input, and the getter
			' falls back to "B8@200" when nothing is stored.
			Settin("Statistic", "JJB") = New JJBiao(value, True).Text2
		End Set
	End Property

	<Category("基本")>
	<DisplayName("左弯钩")>
	<Editor(GetType(WanGou_Editor), GetType(Drawing.Design.UITypeEditor))>
	<TypeConverter(GetType(Converter_WanGou))>
	Public Property LWG As String
		Get
			Return Settin("Statistic", "LWG")
		End Get
		Set(value As String)
			' GetDanPot runs on the value before it is stored, and the same value is then
			' registered with Converter_WanGou.
			CalSteelLine.GetDanPot(value)
			Settin("Statistic", "LWG") = value
			Converter_WanGou.AddText(value)
		End Set
	End Property

	<Category("基本")>
	<DisplayName("右弯钩")>
	<Editor(GetType(WanGou_Editor), GetType(Drawing.Design.UITypeEditor))>
	<TypeConverter(GetType(Converter_WanGou))>
	Public Property RWG As String
		Get
			Return Settin("Statistic", "RWG")
		End Get
		Set(value As String)

			CalSteelLine.GetDanPot(value)
			Settin("Statistic", "RWG") = value.Trim
			Converter_WanGou.AddText(value)
		End Set
	End Property

#End Region

	<Category("其它")>
	<DisplayName("字高")>
	Public Property TH As Integer
		Get
			' Val turns the stored text into a number, so non-numeric text reads as 0; the default
			' is "600".
			Return Val(Settin("Statistic", "TH", "600"))
		End Get
		Set(value As Integer)
			Settin("Statistic", "TH") = value
		End Set
	End Property

	<DisplayName("起步距")>
	<Category("其它")>
	Public Property QBL As Integer
		Get
			Return Val(Settin("Statistic", "QBL", "20"))
		End Get
		Set(value As Integer)
			Settin("Statistic", "QBL") = value
		End Set
	End Property

	<Category("其它")>
	<DisplayName("保护层")>
	Public Property BFC As String
		Get
			Return Settin("Statistic", "BFC", "15")
		End Get
		Set(value As String)
			' The raw value is stored, but BaoList gets the trimmed text and skips duplicates.
			Settin("Statistic", "BFC") = value
			If Not BaoList.Contains(value.Trim) Then
				BaoList.Add(value.Trim)
			End If

		End Set
	End Property

	<Category("接头")>
	<DisplayName("接头类型")>
	Public Property 接头类型 As Peach.接头类型
		Get
			' Kept as the enum's integer code by CInt in the setter and read back through Val.
			Return Val(Settin("JiTou", "jjlx"))
		End Get
		Set(value As Peach.接头类型)
			Settin("JiTou", "jjlx") = CInt(value)
		End Set
	End Property

	<Category("接头")>
	<DisplayName("接头长度")>
	Public Property 接头长度 As String
		Get
			Return Settin("JiTou", "jtcd", "450")
		End Get
		Set(value As String)
			' Deformation runs on the value before it is stored.
			NumEval.Deformation(value)
			Settin("JiTou", "jtcd") = value
		End Set
	End Property

	<RefreshProperties(RefreshProperties.None)>
	<DisplayName("原材长度")>
	<Category("接头")>
	<TypeConverter(GetType(Converter_YuanCai))>
	Public Property 原材长度 As Integer
		Get
			Return Val(Settin("YuanCai", "length", "9000"))
		End Get
		Set(value As Integer)
			' A length of 1000 or less is ignored, keeping the old value (default 9000).
			If value > 1000 Then
				Settin("YuanCai", "length") = value
			End If
		End Set
	End Property

	<Category("异形板")>
	<DisplayName("伸入支座")>
	Public Property 伸入支座 As String
		Get
			Return Settin("YXB_Steel", "插入支座", "0")
		End Get
		Set(value As String)
			NumEval.Deformation(value)
			Settin("YXB_Steel", "插入支座") = value
		End Set
	End Property

	<Category("墙")>
	<DisplayName("墙高")>
	Public Property QH As Integer
		Get
			Return Val(Settin("QiangJin", "矮墙高度", "900"))
		End Get
		Set(value As Integer)
			Settin("QiangJin", "矮墙高度") = value
		End Set
	End Property

	<Category("墙")>
	<DisplayName("排数")>
	Public Property Pai As Integer
		Get
			Return Val(Settin("QiangJin", "排数", "1"))
		End Get
		Set(value As Integer)
			' Only 1, 2 or 3 rows are stored; other values are ignored.
			If value >= 1 And value < 4 Then
				Settin("QiangJin", "排数") = value
			End If
		End Set
	End Property

	<Category("公共设置")>
	<DisplayName("根数舍入")>
	Public Property Rounding As Single '(0-1)
		Get
			Return My.Settings.Quantity
		End Get
		Set(value As Single)
			' Values from 0 to 1 inclusive go to application settings and are saved at once;
			' anything else is ignored.
			If value >= 0 And value <= 1 Then
				My.Settings.Quantity = value
				My.Settings.Save()
			End If

		End Set
	End Property
End Class
