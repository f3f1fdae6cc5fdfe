' Edits the extended data that the "Cg_Jzb" application keeps on a Line or Polyline, through a
' dialog. A constructor reads the entity's XData and stores the buffer, the entity and its text
' field in fields. It fills the text boxes according to the type code in the buffer's second item.
' The OK handler writes the boxes back into the text field with Expression.SetValue, opens the
' entity for write and replaces its XData. For a polyline it also recomputes the end points and
' reshapes the entity through OverrulePolylineGrip.
Imports System.Math
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports JJBiao = Peach.JJBiao
Imports TypedValue = Autodesk.AutoCAD.DatabaseServices.TypedValue
Imports DxfCode = Autodesk.AutoCAD.DatabaseServices.DxfCode
Imports Autodesk.AutoCAD.Runtime
Imports Acad = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Geometry

Public Class 钢筋编辑
    ''' <summary>
    ''' openLine stays Nothing when no matching XData is found, and OK then changes nothing. Len
    ''' holds the start point's X, which no box shows, so it can be written back unchanged. Xdat
    ''' supplies the items that the dialog leaves as they were.
    ''' </summary>
    Dim openLine As Object, Len As Double = 0, Xdat As ResultBuffer, Data As String = ""

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Strips the key text if it was typed into the box, so only the value is stored under that
        ' key.
        TextBox5.Text = TextBox5.Text.Replace("钢筋编号：", "")
        If TypeOf openLine Is Line Then
            Dim JJ As New JJBiao(TextBox1.Text, False)
            If JJ.JJ > 0 Then
                Dim b As Int32 = Xdat(1).Value
                Expression.SetValue(Data, "钢筋编号：", TextBox5.Text)
                ' Matches the constructor: code 3 reads and stores Text, while codes 5 and 6 use
                ' Text2.
                Expression.SetValue(Data, "级别直径：", If(b > 4, JJ.Text2, JJ.Text))
                Dim Bz As String = TextBox6.Text
                NumEval.Deformation(Bz)
                Dim Biao As Int32 = Val(NumEval.Eval(Bz, "Biao", JJ.ZJ1, "ZJ", JJ.ZJ1))
                Expression.SetValue(Data, "伸缩：", CStr(Biao))
                ' The offset has a floor of 100: "50" or an empty box (Val gives 0) stores 100,
                ' and "250" stores 250.
                Dim cd As Int32 = Max(Val(TextBox7.Text), 100)
                Expression.SetValue(Data, "偏距：", CStr(cd))
                ' The entity must be open for write before its XData can be replaced.
                openLine.UpgradeOpen()
                ' Code 6 keeps stored items 2, 4 and 5 and replaces only the text field, since its
                ' other boxes are disabled.
                If b = 6 Then
                    openLine.XData = GetXData2(6, {1041, Xdat(2).Value, 1000, Data, 1012, Xdat(4).Value, 1013, Xdat(5).Value})
                Else
                    Dim P2 As New V_V(TextBox2.Text)
                    ' Code 5 writes 0 as the length because its length box is disabled. The point
                    ' is rebuilt from the kept X and the Y,Z typed into TextBox2.
                    openLine.XData = GetXData2(b, {1071, If(b = 5, 0, Val(TextBox4.Text)), 1000, Data, 1010, _
                                                  New Point3d(Len, P2.V1, P2.V2)})
                End If
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                MsgBox("钢筋级别输入错误,请重新输入！", MsgBoxStyle.OkOnly, "系统提示")
            End If
        ElseIf TypeOf openLine Is Polyline Then '2009-12-07修改
            Dim JJ As New JJBiao(TextBox1.Text, False)
            If JJ.JJ > 0 Then
                Expression.SetValue(Data, "钢筋编号：", TextBox5.Text)
                Expression.SetValue(Data, "级别直径：", JJ.Text)
                Expression.SetValue(Data, "型式：", TextBox3.Text)
                Dim cd As Int32 = Max(Val(TextBox7.Text), 100)
                Expression.SetValue(Data, "偏距：", CStr(cd))
                Dim P2 As New V_V(TextBox2.Text)
                Dim SPt As New Point3d(Len, P2.V1, P2.V2)
                openLine.UpgradeOpen()
                Dim rb As New ResultBuffer
                ' Keeps items 5 to 7 as they were read and rewrites the length, the text field and
                ' the start point.
                rb = EditXData(4, 1071, Val(TextBox4.Text), 1000, Data, 1010, SPt, 1011, _
                               Xdat(5).Value, 1012, Xdat(6).Value, 1040, Xdat(7).Value)
                openLine.XData = rb
                Dim len1 As Int32 = Val(TextBox4.Text)
                Dim cw As Double = Xdat(7).Value
                ' The end points are computed from the new values: start X, length and the stored
                ' 1040 real used as an angle.
                Dim sPoint() As Point3d = OverrulePolylineGrip.GetPointS(openLine, Len, len1, cw) '获取端点
                Dim l2 As New X_LineD(sPoint(0), sPoint(1))
                ' The second segment starts at the first end point and runs twice the length along
                ' that angle before Rotation is applied. Both segments and the new buffer then go
                ' to SetPoly.
                Dim x2 As New X_LineD(l2.X1, l2.Y1, l2.X1 + Cos(cw) * len1 * 2, l2.Y1 + Sin(cw) * len1 * 2)
                x2 = x2.Rotation()
                OverrulePolylineGrip.SetPoly(openLine, l2, x2, rb) '调用修改函数
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                MsgBox("钢筋级别输入错误,请重新输入！", MsgBoxStyle.OkOnly, "系统提示")
            End If
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub 钢筋编辑_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Fills the boxes from a line's XData; the type code decides which boxes are filled or locked.
    ''' </summary>
    Sub New(ByVal Lx As Line)
        ' 此调用是 Windows 窗体设计器所必需的。
        InitializeComponent()
        Xdat = Lx.GetXDataForApplication("Cg_Jzb")
        If Xdat IsNot Nothing Then
            openLine = Lx
            Data = Xdat(3).Value '文字内容
            TextBox5.Text = Expression.GetValue(Data, "钢筋编号：", False)
            TextBox6.Enabled = True
            TextBox6.Text = Expression.GetValue(Data, "伸缩：", False)
            TextBox7.Text = Expression.GetValue(Data, "偏距：", False)
            If Xdat(1).Value = 3 Then '直线钢筋
                TextBox4.Text = Xdat(2).Value
                TextBox1.Text = New JJBiao(Data, False).Text
                Dim P1 As Object = Xdat(4).Value '始点
                Dim P01 As Point3d
                ' Assigning Nothing to a Point3d gives its default with all coordinates zero. A
                ' missing point therefore shows as "0,0" and sets Len to 0.
                If P1 Is Nothing Then
                    P01 = Nothing
                Else
                    P01 = CType(P1, Point3d)
                End If
                Dim SPt As Point3d = P01
                Len = SPt.X
                Me.TextBox2.Text = SPt.Y & "," & SPt.Z
            ElseIf Xdat(1).Value = 5 Then '箍筋
                TextBox3.Enabled = False
                TextBox4.Enabled = False '不可编辑定状筋的长度
                TextBox1.Text = New JJBiao(Data, False).Text2
                Dim P1 As Object = Xdat(4).Value '始点
                Dim P01 As Point3d
                If P1 Is Nothing Then
                    P01 = Nothing
                Else
                    P01 = CType(P1, Point3d)
                End If
                Dim SPt As Point3d = P01
                Len = SPt.X
                Me.TextBox2.Text = SPt.Y & "," & SPt.Z
            ElseIf Xdat(1).Value = 6 Then
                TextBox2.Enabled = False
                TextBox3.Enabled = False
                TextBox4.Enabled = False '只允许修改标题，级别，偏距方向和伸缩。
                TextBox1.Text = New JJBiao(Data, False).Text2
            End If
        End If
    End Sub

    '2009-12-07添加
    Sub New(ByVal Lx As Polyline)
        ' 此调用是 Windows 窗体设计器所必需的。
        InitializeComponent()
        Xdat = Lx.GetXDataForApplication("Cg_Jzb")
        ' Only polylines with type code 4 are accepted; any other leaves openLine as Nothing.
        If Xdat IsNot Nothing AndAlso Xdat(1).Value = 4 Then
            openLine = Lx
            TextBox4.Text = Xdat(2).Value
            Data = Xdat(3).Value '文字内容
            TextBox5.Text = Expression.GetValue(Data, "钢筋编号：", False)
            TextBox1.Text = New JJBiao(Data, False).Text
            TextBox7.Text = Expression.GetValue(Data, "偏距：", False)
            Dim P1 As Object = Xdat(4).Value '始点,注意原来以Y偏移
            Dim P01 As Point3d
            If P1 Is Nothing Then
                P01 = Nothing
            Else
                P01 = CType(P1, Point3d)
            End If
            Dim SPt As Point3d = P01
            Len = SPt.X
            Me.TextBox2.Text = SPt.Y & "," & SPt.Z
            TextBox3.Enabled = True
            TextBox3.Text = Expression.GetValue(Data, "型式：", False)
        End If
    End Sub

End Class
