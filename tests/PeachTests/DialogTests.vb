Imports AutoCAD
Imports Autodesk.AutoCAD.EditorInput
Imports System.Windows.Forms

''' <summary>
''' The properties-palette hijack: with one tagged entity picked, the palette commands open the
''' plug-in's dialog, whose OK writes the data back; and the bar editor 钢筋编辑.
''' </summary>
Public Class DialogTests
    ''' <summary>Picks the entity at (x, y) as the user would, so that the plug-in remembers it.</summary>
    Private Shared Sub Pick(x As Double, y As Double)
        ' The pick is queued before GetSelection runs, so the selection consumes it as user input;
        ' swapping the two lines would leave nothing for GetSelection to read.
        Input.Add(Input.Pick(x, y))
        Host.Document.Editor.GetSelection()
    End Sub
    ''' <summary>
    ''' Texts go into the form's text boxes in the order the Controls collection lists them. More
    ''' texts than boxes throws, and fewer leave the remaining boxes as they were. The form must be
    ''' a Peach.DataDialog or the CType fails.
    ''' </summary>
    Private Shared Sub Fill(f As Form, ParamArray texts As String())
        Dim boxes = f.Controls.OfType(Of TextBox).ToList
        For i = 0 To texts.Length - 1
            boxes(i).Text = texts(i)
        Next
        CType(f, Peach.DataDialog).OK_Button.PerformClick()
    End Sub

    <Fact>
    Public Sub Properties_on_a_stirrup_line_opens_its_dialog_which_refuses_a_bad_count()
        Cad.Start()
        Dim l = Cad.Add(New Line(P(0, 0), P(1000, 0)), "ds", 12, {"A8@100"})
        Pick(500, 0)
        Dim refused As String = Nothing
        ' The handler runs once for each dialog shown. The first time, refused is still Nothing,
        ' so it enters the count "x" and reads the one red label's text. After that it enters the
        ' valid count "4". Single requires exactly one red label when the bad count is refused.
        Cad.OnWindow(Sub(f)
                         If refused Is Nothing Then
                             Fill(f, "A10@150", "x")
                             refused = f.Controls.OfType(Of Label).Single(Function(c) c.ForeColor = Drawing.Color.Red).Text
                         Else
                             Fill(f, "A10@150", "4")
                         End If
                     End Sub)
        Cad.Run("properties")
        Assert.Equal("肢数应为正整数", refused)
        ' The first two typed values are the application name and the kind given to Cad.Add.
        ' Skipping them leaves exactly the two dialog fields, spec and count, in the order Fill
        ' entered them.
        Assert.Equal({"A10@150", "4"}, l.XData.AsArray.Skip(2).Select(Function(v) CStr(v.Value)))
    End Sub

    <Fact>
    Public Sub Properties_on_a_wall_line_stores_the_vertical_bars()
        Cad.Start()
        Dim a = Cad.Add(New Line(P(0, 0), P(1000, 0)), "ds", 2, {"C12@200"})
        Pick(500, 0)
        ' A wall line's dialog takes a single text, which replaces the spec stored at index 2 of
        ' the "ds" data.
        Cad.OnWindow(Sub(f) Fill(f, "C14@150"))
        Cad.Run("properties")
        Assert.Equal("C14@150", a.GetXDataForApplication("ds").AsArray(2).Value)
    End Sub

    <Fact>
    Public Sub Prop_on_a_wall_block_edits_its_attributes()
        Cad.Start()
        Dim br = Cad.Add(New BlockReference(P(0, 0), ObjectId.Null), "L", 2)
        br.AttributeCollection.AppendAttribute(New AttributeReference With {.Tag = "name", .TextString = "Q1", .Position = P(0, 0)})
        Pick(0, 0)
        Cad.OnWindow(Sub(f) Fill(f, "Q2"))
        Cad.Run("prop")
        ' Cad.Windows records the title of each window shown. Exactly one window, titled "墙体属性",
        ' means the block opened only the wall dialog.
        Assert.Equal({"墙体属性"}, Cad.Windows)
        Assert.Equal("Q2", CType(br.AttributeCollection(0).GetObject(OpenMode.ForRead), AttributeReference).TextString)
    End Sub

    <Fact>
    Public Sub Propertiesclose_on_beams_slabs_and_formwork_opens_their_dialogs()
        Cad.Start()
        Dim pl = Cad.Add(New Polyline())
        pl.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
        pl.AddVertexAt(1, New Point2d(1000, 0), 0, 0, 0)
        ' The same polyline is retagged under "c" with kinds 11 and 30, and each pass runs its own
        ' dialog. The titles collected across all three runs are checked in order: "板", "模板" and
        ' "梁属性".
        For Each c In {11, 30}
            Cad.Tag(pl, "c", c, {"B1"})
            Pick(500, 0)
            Cad.OnWindow(Sub(f) Fill(f, "B" & c))
            Cad.Run("propertiesclose")
            Assert.Equal("B" & c, pl.GetXDataForApplication("c").AsArray(2).Value)
        Next
        Cad.Tag(pl, "c", 14)
        ' For kind 14 the XData is replaced wholesale by LData's buffer, and the beam dialog's
        ' value is then read back through LData.JiZong.
        pl.XData = New Peach.LangPolyline.LData(1).GetXData
        Pick(500, 0)
        Cad.OnWindow(Sub(f) Fill(f, "KL7"))
        Cad.Run("propertiesclose")
        Assert.Equal({"板", "模板", "梁属性"}, Cad.Windows)
        Assert.Equal("KL7", New Peach.LangPolyline.LData(pl.GetXDataForApplication(Peach.ECadData)).JiZong)
    End Sub

    <Fact>
    Public Sub The_bar_editor_shows_the_bar_data_and_refuses_a_grade_it_cannot_read()
        Cad.Start()
        Dim l = Cad.Add(New Line(P(0, 0), P(1000, 0)))
        ' The array alternates group codes (1071, 1000, 1010) with their values. The text at index
        ' 3 of the "Cg_Jzb" data holds the number and offset between their markers.
        l.XData = Peach.GetXData2(3, {1071, 1000, 1000, " 钢筋编号： 5 钢筋编号：; 偏距： 150 偏距：;", 1010, New Point3d(10, 20, 30)})
        Using f As New Peach.钢筋编辑(l)
            ' The constructor fills the boxes from the data: 5 and 150 come from between the
            ' markers, and TextBox2 shows the point's Y and Z, "20,30", not X.
            Assert.Equal({"5", "150", "20,30"}, {f.TextBox5.Text, f.TextBox7.Text, f.TextBox2.Text})
            Dim stage = 0
            ' Any other window, such as the prompt raised by a refused grade, is cancelled. Once f
            ' is the only visible form, the first pass clicks OK with the spec and every later
            ' pass clicks Cancel, which closes the dialog.
            Cad.OnWindow(Sub(w)
                             If w IsNot f Then
                                 w.DialogResult = DialogResult.Cancel
                             ElseIf Not System.Windows.Forms.Application.OpenForms.Cast(Of Form).Any(Function(x) x IsNot f AndAlso x.Visible) Then
                                 stage += 1
                                 If stage = 1 Then f.OK_Button.PerformClick() Else f.Cancel_Button.PerformClick()
                             End If
                         End Sub)
            ' The spec is set before ShowDialog so that the OK click sees it.
            f.TextBox1.Text = "C12@150"
            f.ShowDialog()
        End Using
        ' The grade goes through JJBiao, whose pattern is scrambled: every grade is refused.
        Assert.Contains("系统提示", Cad.Windows)
        ' OK was refused and Cancel closed the form, so the text at index 3 is exactly what was
        ' written before the dialog opened.
        Assert.Equal(" 钢筋编号： 5 钢筋编号：; 偏距： 150 偏距：;", l.GetXDataForApplication("Cg_Jzb").AsArray(3).Value)
    End Sub
End Class
