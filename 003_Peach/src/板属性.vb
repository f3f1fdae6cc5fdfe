' Exposes slab settings for editing in a property grid, where each property reads and writes a
' keyed string in the "板属性" section through Settin, so every instance shares the same stored
' values. Numeric and enum getters parse the text with Val, so a missing or blank entry reads as
' 0. Setters normalize input before storing it, by trimming, upper-casing, snapping steps or
' rejecting small values. The shared 取整 function reads the three rounding steps written by the
' 底筋取整, 盖筋取整 and 分布取整 setters, so those setters decide how it snaps lengths.
Imports System.ComponentModel

Class 板属性

    ''' <summary>
    ''' The leading space in " 平板" makes this category sort ahead of the others when the grid orders
    ''' categories alphabetically.
    ''' </summary>
    <DisplayName("编号"), Category(" 平板")>
    Public Property 编号() As String
        Get
            Return Settin("板属性", "编号")
        End Get
        Set(ByVal value As String)
            Settin("板属性", "编号") = value.Trim
        End Set
    End Property

    <DisplayName("规格间距"), Editor(GetType(PropertyEditor), GetType(System.Drawing.Design.UITypeEditor)), Category(" 平板")>
    Public Property 规格间距() As String
        Get
            Return Settin("板属性", "规格间距")
        End Get
        Set(ByVal value As String)
            ' Two JJBiao parses of the same text are combined: the first parse's Text is always
            ' kept, and the second parse's Text is appended after "*" only when its JJ is greater
            ' than zero.
            Dim jj As New JJBiao(value, True)
            Dim str As String = jj.Text
            Dim jj2 As New JJBiao(value, False)
            If jj2.JJ > 0 Then str &= "*" & jj2.Text
            Settin("板属性", "规格间距") = str
        End Set
    End Property

    <Category("盖筋")> <DisplayName("边部规则")> _
            Public Property 边部规则() As 边部规则类型
        Get
            ' Val returns a Double that is implicitly narrowed to the enum, so an unset entry
            ' reads back as the enum's zero value.
            Return Val(Settin("板属性", "边部规则"))
        End Get
        Set(ByVal Value As 边部规则类型)
            Settin("板属性", "边部规则") = CInt(Value).ToString
        End Set
    End Property

    <Category("盖筋")> <DisplayName("中部规则")> _
    Public Property 中部规则() As 中部规则类型
        Get
            Return Val(Settin("板属性", "中部规则"))
        End Get
        Set(ByVal Value As 中部规则类型)
            ' CByte limits what can be stored to 0–255, and an enum value outside that range
            ' raises an OverflowException instead of being saved.
            Settin("板属性", "中部规则") = CStr(CByte(Value))
        End Set
    End Property

    <Category("底筋"), DisplayName("底筋锚入支座")>
    Public Property 底筋锚入() As String
        Get
            Return Settin("板属性", "底筋锚入")
        End Get
        Set(ByVal Value As String)
            NumEval.Deformation(Value)
            Settin("板属性", "底筋锚入") = Value.ToUpper.Trim
        End Set
    End Property

    <Category("盖筋"), DisplayName("支座弯钩")> _
    Public Property 支座弯钩() As String
        Get
            Return Settin("板属性", "支座弯钩")
        End Get
        Set(ByVal Value As String)
            NumEval.Deformation(Value)
            Settin("板属性", "支座弯钩") = Value
        End Set
    End Property

    <Category("盖筋"), DisplayName("板中弯钩")> _
    Public Property 板中弯钩() As String
        Get
            Return Settin("板属性", "板中弯钩")
        End Get
        Set(ByVal Value As String)
            NumEval.Deformation(Value)
            Settin("板属性", "板中弯钩") = Value
        End Set
    End Property

    <Category("分布筋"), DisplayName("分布筋连接")> _
    Public Property 分布连接() As Integer
        Get
            Return Val(Settin("板属性", "分布连接"))
        End Get
        Set(ByVal value As Integer)
            Settin("板属性", "分布连接") = value
        End Set
    End Property


    <DisplayName("字高"), Category(" 平板")> _
    Public Property 字高() As Integer
        Get
            Return Val(Settin("板属性", "字高"))
        End Get
        Set(ByVal Value As Integer)
            Settin("板属性", "字高") = Value
        End Set
    End Property


    <DisplayName("起步距"), Category(" 平板")>
    Public Property 起步距() As String
        Get
            Return Settin("板属性", "起步距")
        End Get
        Set(ByVal Value As String)
            Settin("板属性", "起步距") = Value.Trim
        End Set
    End Property

    Public Function GetQibu(ByVal jj As Integer) As Integer
        ' The starting-distance setting is evaluated as an expression in which the spacing can be
        ' named either jj or d, and Val then reduces the result to a number that is narrowed to
        ' Integer.
        Return Val(NumEval.Eval(起步距, {"jj", jj, "d", jj}))
    End Function

    <DisplayName("保护层"), Category("盖筋")>
    Public Property 保护层() As Integer
        Get
            Return Val(Settin("板属性", "保护层"))
        End Get
        Set(ByVal Value As Integer)
            Settin("板属性", "保护层") = Value
        End Set
    End Property

    <DisplayName("保护层(无支座端)"), Category("底筋")>
    Public Property 保护层2() As Integer
        Get
            Return Val(Settin("板属性", "保护层2"))
        End Get
        Set(ByVal Value As Integer)
            Settin("板属性", "保护层2") = Value
        End Set
    End Property

    <DisplayName("接头类型"), Category("接头")>
    Public Property 接头类型() As 接头类型
        Get
            Return Val(Settin("板属性", "接头类型"))
        End Get
        Set(ByVal value As 接头类型)
            ' The enum converts to its numeric text here, which the getter's Val reads back.
            Settin("板属性", "接头类型") = value
        End Set
    End Property

    <Category("接头")> <DisplayName("接头长度")> _
    Public Property 接头长度() As String
        Get
            Return Settin("板属性", "接头长度")
        End Get
        Set(ByVal Value As String)
            NumEval.Deformation(Value)
            Settin("板属性", "接头长度") = Value
        End Set
    End Property

    <Category("接头")> <DisplayName("原材长度")> _
    <TypeConverter(GetType(Converter_YuanCai))> <RefreshProperties(RefreshProperties.None)> _
    Public Property 原材长度() As Integer
        Get
            Return Val(Settin("板属性", "原材长度"))
        End Get
        Set(ByVal value As Integer)
            ' Values of 1000 or less are silently ignored, leaving the previously stored length
            ' unchanged.
            If value > 1000 Then Settin("板属性", "原材长度") = value
        End Set
    End Property

    <DisplayName("底筋取整"), Category("底筋")>
    Public Property 底筋取整() As Integer
        Get
            Return Val(Settin("板属性", "底筋取整"))
        End Get
        Set(ByVal Value As Integer)
            ' Zero is stored as 1, which 取整 treats as a step below 2 and therefore as no rounding
            ' at all.
            If Value = 0 Then
                Settin("板属性", "底筋取整") = 1
                Return
            End If
            Value = Math.Abs(Value)
            Dim str As String = Value
            Dim i As Integer
            ' The step keeps only the leading digit followed by zeros, after negatives are made
            ' positive. For example, 7 stays 7, 45 becomes 40, 250 becomes 200, and anything with
            ' four or more digits, such as 12345, becomes 1000.
            If str.Length >= 4 Then
                Settin("板属性", "底筋取整") = 1000
            Else
                Dim v As String = Mid(str, 1, 1)
                For i = 2 To str.Length
                    v &= "0"
                Next
                Settin("板属性", "底筋取整") = Val(v)
            End If
        End Set
    End Property

    <DisplayName("盖筋取整"), Category("盖筋")>
    Public Property 盖筋取整() As Integer
        Get
            Return Val(Settin("板属性", "盖筋取整"))
        End Get
        Set(ByVal Value As Integer)
            ' The same step rule as 底筋取整 applies, so 取整 sees only 1, a single digit, a tens or
            ' hundreds multiple of one digit, or 1000.
            If Value = 0 Then
                Settin("板属性", "盖筋取整") = 1
                Return
            End If
            Value = Math.Abs(Value)
            Dim str As String = Value
            Dim i As Integer
            If str.Length >= 4 Then
                Settin("板属性", "盖筋取整") = 1000
            Else
                Dim v As String = Mid(str, 1, 1)
                For i = 2 To str.Length
                    v &= "0"
                Next
                Settin("板属性", "盖筋取整") = Val(v)
            End If
        End Set
    End Property


    <DisplayName("保留标注"), Category("盖筋")>
    Public Property Baolu() As 保留标注
        Get
            Return Val(Settin("板属性", "保留标注"))
        End Get
        Set(ByVal value As 保留标注)
            Dim s As Integer = value
            Settin("板属性", "保留标注") = s.ToString
        End Set
    End Property

    <DisplayName("分布筋取整"), Category("分布筋")>
    Public Property 分布取整() As Integer
        Get
            Return Val(Settin("板属性", "分布取整"))
        End Get
        Set(ByVal Value As Integer)
            ' This uses the same normalization as the other rounding steps, and it is the value
            ' that 取整 uses when its selector is 3.
            If Value = 0 Then
                Settin("板属性", "分布取整") = 1
                Return
            End If
            Value = Math.Abs(Value)
            Dim str As String = Value
            Dim i As Integer
            If str.Length >= 4 Then
                Settin("板属性", "分布取整") = 1000
            Else
                Dim v As String = Mid(str, 1, 1)
                For i = 2 To str.Length
                    v &= "0"
                Next
                Settin("板属性", "分布取整") = Val(v)
            End If
        End Set
    End Property


    <Bindable(True)> <DisplayName("编号替换")> _
    <Category(" 平板")> <Editor(GetType(StringListEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property 符号翻译2() As String()
        Get
            ' Line breaks are unified to LF first, so text saved with either CRLF or LF splits
            ' into one entry per line, and a blank setting reads as Nothing rather than an empty
            ' array.
            Dim str As String = Settin("板属性", "符号翻译2").Replace(vbCrLf, vbLf)
            If String.IsNullOrEmpty(str) Then Return Nothing
            Return Split(str, vbLf)
        End Get
        Set(ByVal Value As String())
            If Value Is Nothing OrElse Value.Length = 0 Then
                Settin("板属性", "符号翻译2") = ""
                Return
            End If
            Dim str As String = ""
            ' Entries are trimmed and blank ones are dropped before joining with LF, so the stored
            ' text never holds empty lines and the getter returns only non-empty entries.
            For Each v As String In Value
                v = v.Trim
                If v <> "" Then
                    str &= If(str = "", "", vbLf) & v
                End If
            Next
            Settin("板属性", "符号翻译2") = str
        End Set
    End Property


    ''' <summary>
    ''' Snaps V in place to a multiple of the rounding step chosen by i (2 for bottom bars, 3 for
    ''' distribution bars, anything else for cover bars) and returns how much V changed, so the
    ''' caller gets both the rounded length and the adjustment.
    ''' </summary>
    Friend Shared Function 取整(ByVal i As Integer, ByRef V As Double) As Double
        Dim j As Integer = 1
        Select Case i
            Case 2
                j = Val(Settin("板属性", "底筋取整"))
            Case 3
                j = Val(Settin("板属性", "分布取整"))
            Case Else
                j = Val(Settin("板属性", "盖筋取整"))
        End Select
        ' A step of 0 or 1 means no rounding, so V is left untouched and the adjustment is 0.
        If j < 2 Then Return 0
        Dim k As Double = V
        ' Adding 0.1 before Math.Round makes fractions above 0.4 round up. With step 100, V=1250
        ' gives 12.6, which rounds to 13, so V becomes 1300 and the function returns 50. V=1230
        ' gives 12.4, which rounds to 12, so V becomes 1200 and the function returns -30.
        Dim n As Double = Math.Round((V / j) + 0.1)
        V = n * j
        Return V - k
    End Function


End Class
