Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

''' <summary>
''' The editing windows of tagged entities: one labelled text box a field, OK and Cancel. OK
''' stores the fields through Save; a field Save refuses is named in the window, which stays open.
''' </summary>
Public Class DataDialog
    Inherits Form
    Protected ReadOnly Boxes As New List(Of TextBox)
    Protected ReadOnly Message As New Label With {.ForeColor = Color.Red, .AutoSize = True}
    Public ReadOnly OK_Button As New Button With {.Text = "确定"}
    Public ReadOnly Cancel_Button As New Button With {.Text = "取消", .DialogResult = DialogResult.Cancel}

    Protected Sub New(ByVal title As String, ByVal ParamArray fields As String())
        Text = title
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MinimizeBox = False : MaximizeBox = False
        For i = 0 To fields.Length - 1
            Controls.Add(New Label With {.Text = fields(i), .Location = New Point(10, 14 + i * 30), .AutoSize = True})
            Dim b As New TextBox With {.Location = New Point(110, 10 + i * 30), .Width = 200}
            Boxes.Add(b)
            Controls.Add(b)
        Next
        Dim y = 10 + fields.Length * 30
        Message.Location = New Point(10, y)
        OK_Button.Location = New Point(154, y + 24)
        Cancel_Button.Location = New Point(236, y + 24)
        Controls.AddRange(New Control() {Message, OK_Button, Cancel_Button})
        ClientSize = New Size(320, y + 56)
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
        AddHandler OK_Button.Click, Sub()
                                        Dim err = Save()
                                        If err = "" Then
                                            DialogResult = DialogResult.OK
                                        Else
                                            Message.Text = err
                                        End If
                                    End Sub
    End Sub

    ''' <summary>Stores the fields; returns "" or what is wrong.</summary>
    Protected Overridable Function Save() As String
        Return ""
    End Function
    ''' <summary>The field's text, or Nothing with a message when it is empty.</summary>
    Protected Function Need(ByVal i As Integer) As String
        Dim s = Boxes(i).Text.Trim
        Return If(s = "", Nothing, s)
    End Function
    Protected Shared Function Item(ByVal rb As ResultBuffer, ByVal i As Integer) As String
        Dim a = rb.AsArray
        Return If(i < a.Length, CStr(a(i).Value), "")
    End Function
End Class

''' <summary>The attributes of a wall block ("L" code 2, or "ZX" code 1 or 2), one field a tag.</summary>
Public Class 墙体属性
    Inherits DataDialog
    Private ReadOnly Atts As New List(Of AttributeReference)
    Public Sub New(ByVal br As BlockReference, ByVal tr As Transaction, Optional ByVal rb As ResultBuffer = Nothing)
        MyBase.New("墙体属性", Tags(br, tr).Select(Function(a) a.Tag).ToArray)
        Atts = Tags(br, tr)
        For i = 0 To Atts.Count - 1
            Boxes(i).Text = Atts(i).TextString
        Next
    End Sub
    Private Shared Function Tags(ByVal br As BlockReference, ByVal tr As Transaction) As List(Of AttributeReference)
        Return br.AttributeCollection.Cast(Of ObjectId).Select(Function(id) CType(tr.GetObject(id, OpenMode.ForRead), AttributeReference)).ToList
    End Function
    Protected Overrides Function Save() As String
        For i = 0 To Atts.Count - 1
            If Need(i) Is Nothing Then Return Atts(i).Tag & "不能为空"
        Next
        For i = 0 To Atts.Count - 1
            Atts(i).UpgradeOpen()
            Atts(i).TextString = Need(i)
        Next
        Return ""
    End Function
End Class

''' <summary>A stirrup ("ds" code 12): spec and number of legs.</summary>
Public Class StirrupDialog
    Inherits DataDialog
    Private ReadOnly Data As GuJinDau
    Public Sub New(ByVal g As GuJinDau)
        MyBase.New("箍筋", "规格间距", "肢数")
        Data = g
        Boxes(0).Text = g.Spec
        Boxes(1).Text = g.Legs
    End Sub
    Protected Overrides Function Save() As String
        If Need(0) Is Nothing Then Return "规格间距不能为空"
        If Not IsNumeric(Boxes(1).Text) OrElse Val(Boxes(1).Text) < 1 Then Return "肢数应为正整数"
        Data.Spec = Need(0)
        Data.Legs = CInt(Val(Boxes(1).Text))
        Data.Commit()
        Return ""
    End Function
End Class

''' <summary>The text of a line or polyline tagged app with a code; OK writes it back.</summary>
Public Class TextDialog
    Inherits DataDialog
    Private ReadOnly Ent As Entity, App As String, Code As Integer, Field As String
    Protected Sub New(ByVal title As String, ByVal field As String, ByVal e As Entity, ByVal app As String, ByVal code As Integer)
        MyBase.New(title, field)
        Ent = e : Me.App = app : Me.Code = code : Me.Field = field
        Dim rb = e.GetXDataForApplication(app)
        If rb IsNot Nothing Then Boxes(0).Text = Item(rb, 2)
    End Sub
    Protected Overrides Function Save() As String
        If Need(0) Is Nothing Then Return Field & "不能为空"
        Ent.UpgradeOpen()
        Ent.XData = New ResultBuffer(New TypedValue(1001, App), New TypedValue(1070, Code), New TypedValue(1000, Need(0)))
        Return ""
    End Function
End Class

''' <summary>A line tagged "ds" code 11: its text.</summary>
Public Class BarLineDialog
    Inherits TextDialog
    Public Sub New(ByVal l As Line, ByVal rb As ResultBuffer)
        MyBase.New("钢筋线", "文字", l, "ds", 11)
    End Sub
End Class

''' <summary>A polyline tagged "c" code 11: its name.</summary>
Public Class SlabDialog
    Inherits TextDialog
    Public Sub New(ByVal pl As Polyline, ByVal rb As ResultBuffer)
        MyBase.New("板", "名称", pl, "c", 11)
    End Sub
End Class

''' <summary>A formwork polyline ("c" code 30): its name.</summary>
Public Class MBDialog
    Inherits TextDialog
    Public Sub New(ByVal pl As Polyline)
        MyBase.New("模板", "名称", pl, "c", 30)
    End Sub
End Class

''' <summary>
''' A wall's vertical bars ("ds" code 2): the spec in the form RegexString.Num1 reads. Unless
''' noMatch (the properties palette), 匹配 (DialogResult.No) stores it too and asks to give it
''' to every wall line.
''' </summary>
Public Class 墙立筋编辑
    Inherits TextDialog
    Public ReadOnly Match_Button As New Button With {.Text = "匹配"}
    Public Sub New(ByVal l As Line, ByVal rb As ResultBuffer, ByVal noMatch As Boolean)
        MyBase.New("墙立筋", "立筋", l, "ds", 2)
        Match_Button.Location = New Point(72, OK_Button.Top)
        Match_Button.Visible = Not noMatch
        Controls.Add(Match_Button)
        AddHandler Match_Button.Click, Sub() If Save() = "" Then DialogResult = DialogResult.No
    End Sub
    Protected Overrides Function Save() As String
        If Not System.Text.RegularExpressions.Regex.IsMatch(Boxes(0).Text, RegexString.Num1) Then Return "立筋格式应如 C12@200"
        Return MyBase.Save()
    End Function
    ''' <summary>Gives these values (a wall line's "ds" data) to every wall line of the drawing.</summary>
    Public Shared Sub 匹配立筋(ByVal values As TypedValue())
        Dim f As New SelectionFilter({New TypedValue(0, "LINE"), New TypedValue(1001, "ds")})
        Dim res = CAD_Editor.SelectAll(f)
        If res.Status <> PromptStatus.OK Then Return
        Using tr = CAD_Transaction()
            For Each so As SelectedObject In res.Value
                Dim l As Line = tr.GetObject(so.ObjectId, OpenMode.ForWrite)
                If XCode(l, "ds") = 2 Then l.XData = New ResultBuffer(values)
            Next
            tr.Commit()
        End Using
    End Sub
End Class

''' <summary>A beam (ECadData): its name (the data's JiZong).</summary>
Public Class 梁属性
    Inherits DataDialog
    Private ReadOnly Beam As Polyline
    Public Sub New(ByVal pl As Polyline)
        MyBase.New("梁属性", "编号")
        Beam = pl
        Boxes(0).Text = New LangPolyline.LData(pl.GetXDataForApplication(ECadData)).JiZong
    End Sub
    Protected Overrides Function Save() As String
        If Need(0) Is Nothing Then Return "编号不能为空"
        Dim d As New LangPolyline.LData(Beam.GetXDataForApplication(ECadData))
        d.JiZong = Need(0)
        Beam.UpgradeOpen()
        Beam.XData = d.GetXData
        Return ""
    End Function
End Class

''' <summary>
''' The layers plan recognition sorts a drawing by, kept in the settings (section 整体识别),
''' several to a list separated by ",": A walls, B beam edges, D column leaders, F hanging lines.
''' </summary>
Public Class LangFormSetUp
    Inherits DataDialog
    Private Shared ReadOnly Keys As String() = {"LayerA", "LayerB", "LayerD", "LayerF"}
    Private Shared ReadOnly Defaults As String() = {"WALL", "BEAM", "DIM_LEAD", "BEAM_HANG"}
    Public Sub New()
        MyBase.New("识别设置", "墙线图层", "梁边图层", "引线图层", "吊筋图层")
        For i = 0 To 3
            Boxes(i).Text = Settin("整体识别", Keys(i), Defaults(i))
        Next
    End Sub
    Protected Overrides Function Save() As String
        For i = 0 To 3
            If Need(i) Is Nothing Then Return "图层不能为空"
        Next
        For i = 0 To 3
            Settin("整体识别", Keys(i)) = Need(i)
        Next
        Return ""
    End Function
    Private Shared Function Layers(ByVal i As Integer) As List(Of String)
        Return Settin("整体识别", Keys(i), Defaults(i)).Split(","c).Select(Function(s) s.Trim).ToList
    End Function
    Public Shared ReadOnly Property LayerA As List(Of String)
        Get
            Return Layers(0)
        End Get
    End Property
    Public Shared ReadOnly Property LayerB As List(Of String)
        Get
            Return Layers(1)
        End Get
    End Property
    Public Shared ReadOnly Property LayerD As List(Of String)
        Get
            Return Layers(2)
        End Get
    End Property
    Public Shared ReadOnly Property LayerF As List(Of String)
        Get
            Return Layers(3)
        End Get
    End Property
    ''' <summary>The user's selection of the plan; Nothing when cancelled.</summary>
    Public Shared Function SelectionAll() As SelectionSet
        Dim res = CAD_Editor.GetSelection()
        Return If(res.Status = PromptStatus.OK, res.Value, Nothing)
    End Function
End Class
