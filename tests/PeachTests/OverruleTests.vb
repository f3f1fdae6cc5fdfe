Imports AutoCAD
Imports Autodesk.AutoCAD.Runtime

''' <summary>What the overrules registered by Initialize draw, grip and explode on tagged entities.</summary>
Public Class OverruleTests
    ''' <summary>
    ''' Each call triggers a new regeneration and returns only what that pass drew, one string per
    ''' primitive.
    ''' </summary>
    Private Shared Function Regen() As List(Of String)
        Host.Document.Editor.Regen()
        Return Host.Document.Editor.LastRegen
    End Function
    Private Shared Function Grips(e As Entity) As GripDataCollection
        Dim g As New GripDataCollection
        ' Only grip points are requested, with 1 and 5 as the view unit size and grip size. Which
        ' grips come back is decided by the overrules on the tagged entity.
        e.GetGripPoints(g, 1, 5, Vector3d.ZAxis, GetGripPointsFlags.GripPointsOnly)
        Return g
    End Function
    Private Shared Function Explode(e As Entity) As List(Of Entity)
        Dim parts As New DBObjectCollection
        ' Each exploded part is cast to Entity, so a part of any other type would fail the Cast.
        e.Explode(parts)
        Return parts.Cast(Of Entity).ToList
    End Function
    ''' <summary>A kind 11 bar from (0,0) to (3000,0): spec C20@200, big half-circle hooks, labels 200 high at 1000.</summary>
    Private Shared Function Bar() As Line
        Dim l = Cad.Add(New Line(P(0, 0), P(3000, 0)))
        ' Data layout by index: 0 is the application, 1 is kind 11, 2 is the spec, 4 is "1", 5 is
        ' the hook, 7 is a point and 8 is the label place. GripSteelLine later reads index 8.
        l.XData = New ResultBuffer(New TypedValue(1001, "Cg_Jzb"), New TypedValue(1070, 11), New TypedValue(1000, "C20@200"), New TypedValue(1000, ""),
                                   New TypedValue(1000, "1"), New TypedValue(1000, "大半圆"), New TypedValue(1000, ""), New TypedValue(1010, P3(200, 200, 0)),
                                   New TypedValue(1040, 1000.0))
        Return l
    End Function
    Private Shared Function P3(x As Double, y As Double, z As Double) As Point3d
        Return New Point3d(x, y, z)
    End Function

    <Fact>
    Public Sub DrawRuleLine_writes_the_wall_line_text()
        Cad.Start()
        Cad.Add(New Line(P(0, 0), P(1000, 0)), "ds", 2, {"C12@200"})
        Assert.Contains(Regen(), Function(s) s.Contains("text ""C12@200"""))
    End Sub

    <Fact>
    Public Sub DrawaSteelLine_draws_the_bar_with_its_hook_and_spec_at_the_label_place()
        Cad.Start()
        Bar()
        Dim drawn = Regen()
        ' The hook precedes the bar in one polyline. It runs from (60,80) to (0,80), down to the
        ' start (0,0), then along to (3000,0).
        Assert.Contains(drawn, Function(s) s.Contains("polyline (60,80) (0,80) (0,0) (3000,0)"))
        Assert.Contains(drawn, Function(s) s.Contains("text ""C20@200"""))
    End Sub

    <Fact>
    Public Sub GripSteelLine_moves_the_label_place()
        Cad.Start()
        Dim l = Bar()
        ' Only the grip of type LangGripA with UI 1 is the label's, and Single asserts there is
        ' exactly one.
        Dim label = Grips(l).Cast(Of Peach.LangGripA).Where(Function(g) g.UI = 1).ToList
        Assert.Equal(P(1000, 0), label.Single.GripPoint)
        ' A move of (500,0) shifts the label place stored at index 8 from 1000 to 1500.
        l.MoveGripPointsAt(New GripDataCollection From {label.Single}, New Vector3d(500, 0, 0), MoveGripPointsFlags.Polar)
        Assert.Equal(1500.0, CDbl(l.GetXDataForApplication("Cg_Jzb").AsArray(8).Value))
    End Sub

    <Fact>
    Public Sub OverrulelineGrip_moves_a_wall_line_by_its_middle()
        Cad.Start()
        Dim l = Cad.Add(New Line(P(0, 0), P(1000, 0)), "ds", 2, {"C12@200"})
        Dim g = Grips(l)
        ' A tagged wall line offers a single grip at its midpoint. Moving it by (0,100) translates
        ' the whole line, so the start goes from (0,0) to (0,100).
        Assert.Equal(P(500, 0), g.Single.GripPoint)
        l.MoveGripPointsAt(g, New Vector3d(0, 100, 0), MoveGripPointsFlags.Polar)
        Assert.Equal(P(0, 100), l.StartPoint)
    End Sub

    <Fact>
    Public Sub Grip_BlockReference_offers_the_insertion_point()
        Cad.Start()
        Dim b = Cad.Add(New BlockReference(P(50, 60), ObjectId.Null), "L", 2)
        Assert.Equal(P(50, 60), Grips(b).Single.GripPoint)
    End Sub

    <Fact>
    Public Sub EMtext_draws_a_table_note_and_MtextExplode_turns_it_into_texts()
        Cad.Start()
        ' The MText is tagged "GJFENG" with kind 13, and \P splits the title from the row. The
        ' overrule draws the title and the row's values as separate texts.
        Dim m = Cad.Add(New MText With {.Contents = "护栏\P标注:评级 线型:A 12+5 30", .Location = P(0, 0), .TextHeight = 400}, "GJFENG", 13)
        Dim drawn = Regen()
        Assert.Contains(drawn, Function(s) s.Contains("text ""护栏"""))
        Assert.Contains(drawn, Function(s) s.Contains("text ""12+5"""))
        ' Exploding yields one DBText joining the title and row with spaces, with "12+5" repeated
        ' at the end.
        Assert.Equal("护栏 标注:评级 线型:A 12+5 30 12+5", Explode(m).Cast(Of DBText).Single.TextString)
        Dim rows As New List(Of Object())
        ' This MText has no tag, so GJFdata adds nothing to rows.
        Peach.EMtext.GJFdata(New MText With {.Contents = "护栏\P标注:评级 线型:A 12+5 30"}, rows)
        Assert.Empty(rows)
        ' A title's bracketed count raises each row's first value.
        Peach.EMtext.GJFdata(Cad.Add(New MText With {.Contents = "护栏(3)\P标注:评级 线型:A 12+5 30"}, "GJFENG", 13), rows)
        ' Element 1 of the single row entry is a list of string arrays, and its fifth field
        ' carries the raised value "12\^3".
        Assert.Equal("12\^3", CType(rows.Single()(1), List(Of String())).Single()(4))
    End Sub

    Private Shared Function Beam() As Polyline
        Dim pl = Cad.Add(New Polyline())
        pl.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
        ' Segment 1 has widths 400. The LData(1) gives the beam its name, one label text and one
        ' entry in ItemKS.
        pl.AddVertexAt(1, New Point2d(1000, 0), 0, 400, 400)
        pl.AddVertexAt(2, New Point2d(5000, 0), 0, 0, 0)
        pl.AddVertexAt(3, New Point2d(6000, 0), 0, 0, 0)
        Dim d As New Peach.LangPolyline.LData(1)
        d.JiZong = "KL1"
        d.ItemTC(0) = "KL1 300x600"
        d.ItemKS(0) = "1000,400,2C20"
        pl.XData = d.GetXData
        Return pl
    End Function

    <Fact>
    Public Sub OverrulePolylineGrip_offers_the_beam_grips_and_moves_a_vertex()
        Cad.Start()
        Dim pl = Beam()
        Dim g = Grips(pl).Cast(Of Peach.LangGripA).ToList
        ' The ten grips are four with UI 0, one per vertex, plus one each for UI 1 to 6.
        Assert.Equal({0, 0, 0, 0, 1, 2, 3, 4, 5, 6}, g.Select(Function(x) x.UI).OrderBy(Function(x) x))
        Dim v1 = g.Single(Function(x) x.UI = 0 AndAlso x.Index = 1)
        ' Only the vertex grip with Index 1 moves, so a shift of -300 takes vertex 1 from (1000,0)
        ' to (700,0).
        pl.MoveGripPointsAt(New GripDataCollection From {v1}, New Vector3d(-300, 0, 0), MoveGripPointsFlags.Polar)
        Assert.Equal(New Point2d(700, 0), pl.GetPoint2dAt(1))
    End Sub

    <Fact>
    Public Sub PolylineExplode_leaves_a_plain_outline_and_the_labels()
        Cad.Start()
        Dim parts = Explode(Beam())
        ' The exploded outline carries no XData, and the label becomes a plain DBText holding
        ' ItemTC(0).
        Assert.Null(parts.OfType(Of Polyline).Single.XData)
        Assert.Equal("KL1 300x600", parts.OfType(Of DBText).Single.TextString)
    End Sub

    Private Shared Function Kind4() As Polyline
        Dim pl = Cad.Add(New Polyline())
        For Each x In {0, 1000, 2000}
            pl.AddVertexAt(pl.NumberOfVertices, New Point2d(x, 0), 0, 35, 35)
        Next
        ' The polyline has three vertices of width 35, tagged kind 4 with bar number 7 between the
        ' markers.
        pl.XData = Peach.GetXData2(4, {1071, 2000, 1000, " 钢筋编号： 7 钢筋编号：;", 1010, P(0, 0)})
        Return pl
    End Function

    <Fact>
    Public Sub DrawSpecialLine_writes_the_bar_number_and_SpecialGrip_moves_an_end()
        Cad.Start()
        Dim pl = Kind4()
        ' The bar number is drawn with a trailing space, "7 ".
        Assert.Contains(Regen(), Function(s) s.Contains("text ""7 """))
        Dim g = Grips(pl)
        ' The last grip moves only the end vertex, from (2000,0) to (2000,300).
        pl.MoveGripPointsAt(New GripDataCollection From {g.Last}, New Vector3d(0, 300, 0), MoveGripPointsFlags.Polar)
        Assert.Equal(New Point2d(2000, 300), pl.GetPoint2dAt(2))
    End Sub

    <Fact>
    Public Sub MBClassDraw_writes_the_formwork_name()
        Cad.Start()
        Dim pl = Cad.Add(New Polyline())
        For Each v In {New Point2d(0, 0), New Point2d(1000, 0), New Point2d(1000, 600)}
            pl.AddVertexAt(pl.NumberOfVertices, v, 0, 0, 0)
        Next
        ' Kind 30 under "c" is formwork, and its first data value, "MB-1", is drawn as the name.
        Cad.Tag(pl, "c", 30, {"MB-1"})
        Assert.Contains(Regen(), Function(s) s.Contains("text ""MB-1"""))
    End Sub

    <Fact>
    Public Sub DrawaSteelText_frames_the_short_label()
        Cad.Start()
        Cad.Add(New DBText With {.TextString = "{C8|x}", .Position = P(0, 0), .AlignmentPoint = P(0, 0), .Height = 100, .TextStyleName = "Standard"}, Peach.PENAME_A6, 12)
        Dim drawn = Regen()
        Assert.Contains(drawn, Function(s) s.Contains("text ""C8"""))
        ' Only "C8", the part before the "|", is drawn, and exactly four line primitives frame it.
        Assert.Equal(4, drawn.Where(Function(s) s.Contains("line ")).Count)
    End Sub

    <Fact>
    Public Sub DrawaSteelText_draws_a_left_label_at_its_position()
        Cad.Start()
        ' With no AlignmentPoint set, the label is drawn at Position (1000,500,0).
        Cad.Add(New DBText With {.TextString = "{C8|x}", .Position = P(1000, 500), .Height = 100, .TextStyleName = "Standard"}, Peach.PENAME_A6, 12)
        Assert.Contains(Regen(), Function(s) s.Contains("text ""C8"" at (1000,500,0)"))
        Dim plain As New DBText With {.TextString = "{C8|x}"}, len = 0, specs As New Dictionary(Of String, List(Of Object))
        ' This text is not tagged, so BJdata returns "" and GJFdata adds no specs.
        Assert.Equal("", Peach.DrawaSteelText.BJdata(plain, len))
        Peach.DrawaSteelText.GJFdata(plain, specs)
        Assert.Empty(specs)
    End Sub

    <Fact>
    Public Sub BlockReference_ObjectRule_copies_a_tagged_wall_block_as_a_plain_one()
        Cad.Start()
        Dim b = Cad.Add(New BlockReference(P(0, 0), ObjectId.Null), "EWDSM50", 2)
        ' The copy goes through the block overrule, and afterwards the drawing holds two blocks.
        ' The copy carries kind 2 under "EWDSM50".
        Dim c = Host.Copy(b)
        Assert.Equal(2, Cad.All(Of BlockReference).Count)
        Assert.Equal(2, CInt(c.GetXDataForApplication("EWDSM50").AsArray(1).Value))
    End Sub

    <Fact>
    Public Sub LineExplode_turns_a_bar_with_a_lap_into_its_pieces_and_lengths()
        Cad.Start()
        Dim l = Bar()
        Dim a = l.XData.AsArray.ToList
        ' A second point appended after the label place adds a lap to the bar. Exploding then
        ' erases the original and yields two polylines with the spec and two lengths as texts.
        a.Add(New TypedValue(1010, P3(1200, 0, 600)))
        l.XData = New ResultBuffer(a.ToArray)
        Dim parts = Explode(l)
        Assert.True(l.IsErased)
        Assert.Equal({"C20@200", "1500", "2100"}, parts.OfType(Of DBText).Select(Function(t) t.TextString))
        Assert.Equal(2, parts.OfType(Of Polyline).Count)
    End Sub

    <Fact>
    Public Sub LineExplode_turns_a_stirrup_line_into_its_outline_and_labels()
        Cad.Start()
        ' The stirrup line is kind 5 under "Cg_Jzb", holding 0.0, the marker text and a point.
        Dim l = Cad.Add(New Line(P(0, 0), P(2000, 0)), "Cg_Jzb", 5, {0.0, " 偏距： 150 偏距：; 钢筋编号： 3 钢筋编号：;", P3(0, 100, 100)})
        Dim parts = Explode(l)
        Assert.True(l.IsErased)
        ' The outline is one four-vertex polyline. Its texts are the number, the spec's diameter
        ' and the line's length, 2000, in that order.
        Assert.Equal(4, parts.OfType(Of Polyline).Single.NumberOfVertices)
        ' The spec between them is JJBiao's, whose pattern is scrambled: no diameter, "0".
        Assert.Equal({"3", "0", "2000"}, parts.OfType(Of DBText).Select(Function(t) t.TextString))
        Assert.Equal(200.0, parts.OfType(Of DBText).First.Height)
    End Sub
End Class
