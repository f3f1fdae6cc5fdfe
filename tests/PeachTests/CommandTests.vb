Imports AutoCAD
Imports Autodesk.AutoCAD.EditorInput

''' <summary>The commands of CadTool, PluginEvents and 011, each run by name on a drawing made for it.</summary>
Public Class CommandTests
    ''' <summary>
    ''' Every test text is 250 high in the Standard style, placed at z 0.
    ''' </summary>
    Private Shared Function Text(s As String, x As Double, y As Double) As DBText
        Return New DBText With {.TextString = s, .Position = P(x, y), .Height = 250, .TextStyleName = "Standard"}
    End Function
    ''' <summary>
    ''' Messages is the editor's recorded output; the tests filter it by prefixes such as "alert" or
    ''' "command: ".
    ''' </summary>
    Private Shared ReadOnly Property Messages As List(Of String)
        Get
            Return Host.Document.Editor.Messages
        End Get
    End Property

    <Fact>
    Public Sub EUnlock_shows_the_types_and_changes_nothing()
        ' Input.All is queued as the reply; the window this command opens is cancelled by the
        ' default answer that Start sets.
        Cad.Start(Input.All)
        Cad.Add(New Line(P(0, 0), P(10, 0)))
        Assert.True(Cad.Run("EUnlock"))
        ' Exactly one window title is recorded, and the single line left shows that nothing was
        ' erased or added.
        Assert.Single(Cad.Windows)
        Assert.Single(Cad.All(Of Line))
    End Sub

    <Fact>
    Public Sub ELayersShowAll_turns_every_layer_on()
        Cad.Start()
        ' The layer is added through the COM application object and turned off before the command
        ' runs.
        Dim off = Peach.COM_Application.ActiveDocument.Layers.Add("墙")
        off.LayerOn = False
        Cad.Run("ELayersShowAll")
        Assert.True(off.LayerOn)
    End Sub

    <Fact>
    Public Sub ECATTDEF_turns_visible_definitions_into_texts_and_erases_all()
        Cad.Start(Input.All)
        Cad.Add(New AttributeDefinition With {.Tag = "NAME", .TextString = "墙1", .Position = P(0, 0), .Height = 250})
        ' The definition with Visible False must leave no text behind, so Single fails if both
        ' definitions or neither became texts.
        Cad.Add(New AttributeDefinition With {.Tag = "HIDE", .TextString = "x", .Position = P(0, 500), .Visible = False})
        Cad.Run("ECATTDEF")
        Assert.Equal("墙1", Cad.All(Of DBText).Single.TextString)
    End Sub

    <Fact>
    Public Sub ESele_lists_the_type_and_extension_dictionary_entries()
        Cad.Start(Input.All)
        Dim l = Cad.Add(New Line(P(0, 0), P(10, 0)))
        l.CreateExtensionDictionary()
        Dim inner As New DBDictionary
        ' A nested dictionary holding one Xrecord is put under the line's extension dictionary, so
        ' the listing has entries to show.
        CType(l.ExtensionDictionary.GetObject(OpenMode.ForWrite), DBDictionary).SetAt("ACAD_XREC", inner)
        inner.SetAt("R1", New Xrecord)
        ' A line without an extension dictionary shows its type alone.
        Cad.Add(New Line(P(0, 100), P(10, 100)))
        Cad.Run("ESele")
        ' Each window is cancelled by the default answer, so reaching three titles across the two
        ' lines shows that the command goes on after each cancel.
        Assert.Equal(3, Cad.Windows.Count)
    End Sub

    <Fact>
    Public Sub ECARC_replaces_flat_arcs_by_lines_only()
        Cad.Start(Input.All)
        ' The first arc spans 0.72 radians about the top of its circle, and the second is a half
        ' circle; only the first must turn into a line.
        Cad.Add(New Arc(P(0, 0), 1000, Math.PI / 2 - 0.36, Math.PI / 2 + 0.36))
        Cad.Add(New Arc(P(5000, 0), 1000, 0, Math.PI))
        Cad.Run("ECARC")
        Dim l = Cad.All(Of Line).Single
        ' The line starts at the arc's start point: x = 1000·cos(π/2 − 0.36) = 1000·sin(0.36) ≈
        ' 352.27, compared to six places.
        Assert.Equal(1000 * Math.Cos(Math.PI / 2 - 0.36), l.StartPoint.X, 6)
        Assert.Single(Cad.All(Of Arc))
    End Sub

    <Fact>
    Public Sub EPart_divides_the_gap_between_two_lines_and_refuses_one_part()
        ' The replies are the part count 3, then one pick on each line at x 1500. The 900 gap
        ' split into three gives new lines at y 300 and 600.
        Cad.Start(3, Input.Pick(1500, 0), Input.Pick(1500, 900))
        Cad.Add(New Line(P(0, 0), P(3000, 0)))
        Cad.Add(New Line(P(0, 900), P(3000, 900)))
        Cad.Run("EPart")
        Dim parts = Cad.All(Of Line).Where(Function(x) x.Layer = "212为节点线").Select(Function(x) x.StartPoint.Y).OrderBy(Function(y) y)
        Assert.Equal({300.0, 600.0}, parts.Select(Function(y) Math.Round(y, 6)))
        ' With one part asked for, the count stays at four lines (two drawn here, two from the
        ' first run), so nothing is added.
        Input.Add(1, Input.Pick(1500, 0), Input.Pick(1500, 900))
        Cad.Run("EPart")
        Assert.Equal(4, Cad.All(Of Line).Count)
    End Sub

    <Fact>
    Public Sub GetIntegerOrKeywordFromUser_reports_the_keyword_or_the_number()
        ' Replies are used in order across the two runs: the first run gets the keyword, the
        ' second the number.
        Cad.Start("Orange", 7)
        Cad.Run("GetIntegerOrKeywordFromUser")
        Cad.Run("GetIntegerOrKeywordFromUser")
        Assert.Equal({"alert: 选择了关键字 Orange", "alert: 选择了数字 7"}, Messages.Where(Function(m) m.StartsWith("alert")))
    End Sub

    <Fact>
    Public Sub GetKeywordFromUser_reports_the_keyword()
        Cad.Start("pe")
        Cad.Run("GetKeywordFromUser")
        ' The reply "pe" must be reported as the full keyword Pear.
        Assert.Contains("alert: 选择了关键字 Pear", Messages)
    End Sub

    <Fact>
    Public Sub ESD_scales_the_selection_along_X()
        ' The replies are a direction keyword, a base point, a scale and a selection. Scaling X by
        ' 2 about x 0 moves the ends from 100 and 300 to 200 and 600; Y stays 50.
        Cad.Start("大方", P(0, 0), 2.0, Input.All)
        Dim l = Cad.Add(New Line(P(100, 50), P(300, 50)))
        Cad.Run("ESD")
        Assert.Equal(P(200, 50), l.StartPoint)
        Assert.Equal(P(600, 50), l.EndPoint)
        ' About base x 400 with scale 0.5: 200 becomes 400 + (200 − 400)·0.5 = 300, and 600
        ' becomes 500.
        Input.Add("大方", P(400, 0), 0.5, Input.All)
        Cad.Run("ESD")
        Assert.Equal(P(300, 50), l.StartPoint)
        Assert.Equal(P(500, 50), l.EndPoint)
    End Sub

    <Fact>
    Public Sub ESD_scales_along_Y_along_X_and_Y_or_by_the_typed_scale()
        Cad.Start("小方", P(0, 0), 2.0, Input.All)
        Dim l = Cad.Add(New Line(P(100, 50), P(300, 50)))
        Cad.Run("ESD")
        ' Only Y doubles here: y 50 becomes 100 while x stays 100.
        Assert.Equal(P(100, 100), l.StartPoint)
        Input.Add("水平", P(0, 0), 3.0, Input.All)
        Cad.Run("ESD")
        ' Both axes triple from (100, 100), giving (300, 300); the end goes from (300, 100) to
        ' (900, 300).
        Assert.Equal(P(300, 300), l.StartPoint)
        Input.Add("0.5", P(0, 0), 3.0, Input.All)
        Cad.Run("ESD")
        ' The typed 0.5 is applied to both axes: (300, 300) becomes (150, 150) and (900, 300)
        ' becomes (450, 150).
        Assert.Equal(P(150, 150), l.StartPoint)
        Assert.Equal(P(450, 150), l.EndPoint)
    End Sub

    <Fact>
    Public Sub ESD_ends_on_a_reply_that_is_neither_a_direction_nor_a_scale()
        Cad.Start("abc", P(0, 0), 2.0, Input.All)
        Dim l = Cad.Add(New Line(P(100, 50), P(300, 50)))
        Cad.Run("ESD")
        Assert.Equal(P(100, 50), l.StartPoint)
        ' "abc" ends the command at once; the line is untouched and the three later replies stay
        ' queued.
        Assert.Equal(3, Input.Count)
    End Sub

    <Fact>
    Public Sub The_toolbar_gets_three_buttons_at_the_saved_place()
        Cad.Start()
        ' The settings are written before the toolbar is built, and the assertions below show it
        ' reads its type and position from them.
        Peach.Settin("4.0", "ToolbarType") = "4"
        Peach.Settin("4.0", "ToolbarX") = "120"
        Peach.Settin("4.0", "ToolbarY") = "80"
        Dim tb = Peach.MenuGroup.AddToolbarFF()
        Assert.Equal("Peach", tb.Name)
        Assert.Equal(3, tb.Count)
        Assert.Equal("^C^C_XValue ", tb.Item(1).Macro)
        Assert.Equal({120, 80}, New Integer() {tb.Left, tb.Top})
        Assert.True(tb.Visible)
    End Sub

    <Fact>
    Public Sub ELines_sends_the_width_script_clamped_to_100()
        Cad.Start(250)
        Cad.Run("ELines")
        Dim sent = Messages.Single(Function(m) m.StartsWith("command: "))
        ' The width reply of 250 is sent as 100. The trailing empty element makes the script end
        ' with a carriage return after the last answer.
        Assert.Contains(String.Join(Microsoft.VisualBasic.vbCr, {"_setstyle", "W", "100", ""}), sent)
    End Sub

    <Fact>
    Public Sub ZX_opens_the_dialog_of_the_picked_line_and_stores_its_text()
        Cad.Start(Input.Pick(50, 0))
        ' The line carries ZX data with code 11. The window answer types into the first text box
        ' and clicks OK, which closes the window.
        Dim l = Cad.Add(New Line(P(0, 0), P(100, 0)), "ZX", 11)
        Cad.OnWindow(Sub(f)
                         f.Controls.OfType(Of System.Windows.Forms.TextBox).First.Text = "2C20"
                         CType(f, Peach.DataDialog).OK_Button.PerformClick()
                     End Sub)
        Cad.Run("ZX")
        Assert.Equal({"钢筋线"}, Cad.Windows)
        ' In the ds data, index 2 holds the first value after the application name and the code,
        ' following the layout Cad.Tag writes.
        Assert.Equal("2C20", l.GetXDataForApplication("ds").AsArray(2).Value)
    End Sub

    <Fact>
    Public Sub ZX_on_a_wall_line_matches_its_vertical_bars_to_every_wall_line()
        Cad.Start(Input.Pick(500, 0))
        Dim a = Cad.Add(New Line(P(0, 0), P(1000, 0)), "ZX", 2)
        Cad.Tag(a, "ds", 2, {"C12@200"})
        ' Only a is tagged ZX and picked. b has ds data alone, yet Match_Button must carry the new
        ' bars to b as well.
        Dim b = Cad.Add(New Line(P(0, 500), P(1000, 500)), "ds", 2, {"C10@200"})
        Cad.OnWindow(Sub(f)
                         f.Controls.OfType(Of System.Windows.Forms.TextBox).First.Text = "C14@150"
                         CType(f, Peach.墙立筋编辑).Match_Button.PerformClick()
                     End Sub)
        Cad.Run("ZX")
        Assert.Equal("C14@150", b.GetXDataForApplication("ds").AsArray(2).Value)
    End Sub

    <Fact>
    Public Sub ECTEXT_turns_each_note_line_into_a_text_without_its_number()
        Cad.Start(Input.All)
        ' \P splits the contents into two lines. The leading numbers must be dropped, and the
        ' layer and colour must be copied to each text.
        Cad.Add(New MText With {.Contents = "1.第一行\P2.第二行", .Location = P(0, 3000), .TextHeight = 250, .Layer = "说明", .ColorIndex = 3})
        ' The first baseline sits a text height below a top attachment, and on a middle one.
        Cad.Add(New MText With {.Contents = "顶", .Location = P(0, 6000), .TextHeight = 250, .Attachment = AttachmentPoint.TopCenter})
        Cad.Add(New MText With {.Contents = "中", .Location = P(0, 9000), .TextHeight = 250, .Attachment = AttachmentPoint.MiddleLeft})
        Cad.Run("ECTEXT")
        Assert.Empty(Cad.All(Of MText))
        Dim texts = Cad.All(Of DBText)
        Assert.Equal({"第一行", "第二行", "顶", "中"}, texts.Select(Function(t) t.TextString))
        ' With the default attachment, the first baseline is one text height below the location:
        ' 3000 − 250 = 2750.
        Assert.Equal(2750.0, texts(0).Position.Y)
        Assert.Equal({"说明", "说明"}, texts.Take(2).Select(Function(t) t.Layer))
        Assert.Equal(3, texts(0).ColorIndex)
        ' The top-centre note at 6000 gives 5750; the middle-left note keeps 9000. These two are
        ' checked by their alignment points.
        Assert.Equal({5750.0, 9000.0}, texts.Skip(2).Select(Function(t) t.AlignmentPoint.Y))
    End Sub

    <Fact>
    Public Sub EMTEXT_tags_notes()
        Cad.Start(Input.All)
        Dim m = Cad.Add(New MText With {.Contents = "x", .Location = P(0, 0)})
        Cad.Run("EMTEXT")
        ' Index 0 of the data holds the application name, and index 1 holds the code 13.
        Assert.Equal(13, CInt(m.GetXDataForApplication("PUUB_Word").AsArray(1).Value))
    End Sub

    <Fact>
    Public Sub EHeldEntity_hides_all_but_notes_and_EShowAllEntity_shows_them()
        Cad.Start(Input.All)
        Dim l = Cad.Add(New Line(P(0, 0), P(10, 0)))
        Dim m = Cad.Add(New MText With {.Contents = "x", .Location = P(0, 0)})
        Cad.Run("EHeldEntity")
        Assert.False(l.Visible)
        Assert.True(m.Visible)
        Cad.Run("EShowAllEntity")
        Assert.True(l.Visible)
    End Sub

    <Fact>
    Public Sub EShowEntity_keeps_only_the_picked_hidden_entity_shown()
        ' The pick at (5, 0) lies on a only, so after the command b must stay hidden.
        Cad.Start(Input.Pick(5, 0))
        Dim a = Cad.Add(New Line(P(0, 0), P(10, 0)))
        Dim b = Cad.Add(New Line(P(0, 100), P(10, 100)))
        a.Visible = False : b.Visible = False
        Cad.Run("EShowEntity")
        Assert.True(a.Visible)
        Assert.False(b.Visible)
    End Sub

    <Fact>
    Public Sub ESetTextGuoBiao_writes_codes_sets_the_fonts_and_replaces_definitions()
        Cad.Start(Input.All)
        Dim t = Cad.Add(Text("Φ12±5°", 0, 0))
        Cad.Add(New AttributeDefinition With {.Tag = "NAME", .Position = P(0, 1000), .TextStyleName = "Standard"})
        Cad.Run("ESetTextGuoBiao")
        ' Φ, ± and ° become the codes %%c, %%p and %%d.
        Assert.Equal("%%c12%%p5%%d", t.TextString)
        Dim st As TextStyleTableRecord = t.TextStyleId.GetObject(OpenMode.ForRead)
        Assert.Equal("XFX.SHX", st.FileName)
        Assert.Equal(0.7, st.XScale)
        ' The definition is replaced by a text showing its tag, and no definition remains.
        Assert.Contains(Cad.All(Of DBText), Function(x) x.TextString = "NAME")
        Assert.Empty(Cad.All(Of AttributeDefinition))
    End Sub

    <Fact>
    Public Sub EJT_exports_lines_and_texts_as_xml()
        Cad.Start(Input.All)
        Cad.Add(New Line(P(0, 0), P(10, 0)))
        Cad.Add(Text("A&B", 0, 100))
        Cad.Run("EJT")
        Dim xml = System.Xml.Linq.XDocument.Load(IO.Path.Combine(Peach.GetDLLPath(), "TuXing.xml"))
        Assert.Equal({"Line", "Text"}, xml.Root.Elements.Select(Function(e) e.Attribute("LX").Value))
        ' The ampersand must survive the round trip through XML escaping.
        Assert.Equal("A&B", xml.Root.Elements.Last.Attribute("Text").Value)
    End Sub

    <Fact>
    Public Sub ETZPOJIAI_sends_the_insert_for_a_picked_wall_line()
        Cad.Start(Input.Pick(5, 0))
        Cad.Add(New Line(P(0, 0), P(10, 0)))
        Cad.Run("ETZPOJIAI")
        Assert.Contains(Messages, Function(m) m.StartsWith("command: Insert -g ""打断破基墙.dwg""(lambda"))
    End Sub

    <Fact>
    Public Sub ECP_copies_the_picked_entities_to_the_clipboard()
        Cad.Start()
        Dim l = Cad.Add(New Line(P(0, 0), P(10, 0)))
        ' The selection is made before the command runs, so Start queues no replies.
        Host.Document.Editor.SetImpliedSelection({l.ObjectId})
        Cad.Run("ECP")
        Dim b As Byte() = System.Windows.Clipboard.GetDataObject().GetData(GetType(Byte()))
        ' The first fifteen bytes must match a fixed header, and the total length is fixed for one
        ' copied line.
        Assert.Equal(New Byte() {1, 3, 7, 8, 0, 8, 8, 7, 8, 3, 3, 1, 0, 0, 0}, b.Take(15))
        Assert.Equal(15 + 8 + 4 + 4 + 48, b.Length)
    End Sub

    <Fact>
    Public Sub ECP_copies_a_text_that_ECATTDEF_made()
        Cad.Start(Input.All)
        Cad.Add(New AttributeDefinition With {.Tag = "NAME", .TextString = "墙1", .Position = P(0, 0), .Height = 250})
        Cad.Run("ECATTDEF")
        Host.Document.Editor.SetImpliedSelection({Cad.All(Of DBText).Single.ObjectId})
        ' A text made by ECATTDEF must copy without the command failing.
        Assert.True(Cad.Run("ECP"))
    End Sub

    <Fact>
    Public Sub EGOUJANTJ_counts_the_texts_of_each_key_with_the_prefix()
        ' The replies are the prefix KL, the selection and a placement point. L3 lacks the prefix,
        ' so it gets no count.
        Cad.Start("KL", Input.All, P(0, 0))
        Cad.Add(Text("KL1", 0, 0)) : Cad.Add(Text("KL1", 0, 300)) : Cad.Add(Text("KL2", 0, 600)) : Cad.Add(Text("L3", 0, 900))
        Cad.Run("EGOUJANTJ")
        Dim labels = Cad.All(Of DBText).Where(Function(t) t.TextString.Contains("数量"))
        Assert.Equal({"KL1数量：2", "KL2数量：1"}, labels.Select(Function(t) t.TextString))
        ' The last label sits 500 below the placement point (0, 0).
        Assert.Equal(-500.0, labels.Last.Position.Y)
    End Sub

    <Fact>
    Public Sub SetWindowIcon_and_SetNothing_are_empty_commands()
        Cad.Start()
        Assert.True(Cad.Run("SetWindowIcon"))
        Assert.True(Cad.Run("SetNothing"))
        ' Both commands must succeed and leave model space empty.
        Assert.Empty(Host.Database.ModelSpace)
    End Sub

    <Fact>
    Public Sub LangToolXuanZhePinMian_merges_beam_edges_and_reads_column_labels()
        Cad.Start(Input.All)
        For Each y In {0, 300}
            ' The two BEAM lines lie 300 apart, so the merged line on layer 0 runs at y 150 with
            ' the same 4000 length.
            Cad.Add(New Line(P(0, y), P(4000, y))).Layer = "BEAM"
        Next
        Cad.Add(New Line(P(1000, 2000), P(1000, 3000))).Layer = "DIM_LEAD"
        Dim label = Cad.Add(New DBText With {.TextString = "KZ1 2", .Position = P(1050, 2500), .Height = 200})
        Cad.Run("LangToolXuanZhePinMian")
        Dim centre = Cad.All(Of Line).Single(Function(l) l.Layer = "0")
        Assert.Equal(150.0, centre.StartPoint.Y, 6)
        Assert.Equal(4000.0, Math.Abs(centre.EndPoint.X - centre.StartPoint.X), 6)
        ' The column label near the DIM_LEAD line must end up with colour 1.
        Assert.Equal(1, label.ColorIndex)
    End Sub
End Class
