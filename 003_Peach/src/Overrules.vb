Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Runtime

''' <summary>
''' Which overrule takes an entity: the code (item 1) of its extended data. Wall and stirrup lines
''' carry "ds" (code, text[, legs]); beams, slabs and formwork polylines carry "c" (code, name);
''' bars carry "Cg_Jzb": kinds 3, 5, 6 and 11 on lines, 4 on polylines. A kind 11 bar holds its
''' spec (2), note (3), number (4), hooks (5, 6), label heights (7: length, spec, note), label
''' place along the bar (8), then one point a lap (X distance from the last, Z lap length).
''' </summary>
Friend Module OverruleData
    ''' <summary>The code of the entity's data for app, or -1.</summary>
    Friend Function XCode(ByVal o As RXObject, ByVal app As String) As Integer
        Dim rb = TryCast(o, DBObject)?.GetXDataForApplication(app)
        If rb Is Nothing OrElse rb.AsArray.Length < 2 Then Return -1
        Return CInt(rb.AsArray(1).Value)
    End Function
    ''' <summary>Text along a bar line's writing direction, centred above its middle.</summary>
    Friend Sub LabelLine(ByVal wd As WorldDraw, ByVal l As Line, ByVal text As String, ByVal h As Double)
        Dim d As New CalSteelLine.Data(l)
        Dim m = d.SP + d.N * (d.LEN / 2) + R90(d.N) * (h * d.K / 2)
        Draw_Mtext.DrawText(wd, text, h, m.X, m.Y, 1)
    End Sub
End Module

''' <summary>Wall and stirrup lines ("ds"): the line, and its text over the middle.</summary>
Public Class DrawRuleLine
    Inherits DrawableOverrule
    Public Overrides Function IsApplicable(ByVal subject As RXObject) As Boolean
        Return XCode(subject, "ds") >= 0
    End Function
    Public Overrides Function WorldDraw(ByVal drawable As Drawable, ByVal wd As WorldDraw) As Boolean
        MyBase.WorldDraw(drawable, wd)
        Dim l As Line = drawable
        LabelLine(wd, l, CStr(l.GetXDataForApplication("ds").AsArray(2).Value), 250)
        Return True
    End Function
End Class

''' <summary>Kind 11 bars: the bar outline with its hooks instead of the line, and its spec at the label place.</summary>
Public Class DrawaSteelLine
    Inherits DrawableOverrule
    Public Overrides Function IsApplicable(ByVal subject As RXObject) As Boolean
        Return XCode(subject, "Cg_Jzb") = 11
    End Function
    ''' <summary>The label place along a bar of length len: the middle unless it lies inside the bar.</summary>
    Public Shared Sub TextPoint(ByRef tl As Double, ByVal len As Double)
        If tl <= 0 OrElse tl >= len Then tl = len / 2
    End Sub
    Public Overrides Function WorldDraw(ByVal drawable As Drawable, ByVal wd As WorldDraw) As Boolean
        Dim l As Line = drawable
        Dim a = l.GetXDataForApplication("Cg_Jzb").AsArray
        Dim d As New CalSteelLine.Data(l)
        Using pl = CalSteelLine.GetPolyline(d, a, {True, True})
            wd.Geometry.Polyline(pl, 0, pl.NumberOfVertices - 1)
        End Using
        Dim tl As Double = a(8).Value
        TextPoint(tl, d.LEN)
        Dim h = CType(a(7).Value, Point3d).Y
        Dim p = d.SP + d.N * tl + R90(d.N) * (50 * d.K)
        Draw_Mtext.DrawText(wd, CStr(a(2).Value), h, p.X, p.Y, 1)
        Return True
    End Function
End Class

''' <summary>Kind 11 bars: grips at the ends and at the label; the label grip moves the label place.</summary>
Public Class GripSteelLine
    Inherits GripOverrule
    Public Overrides Function IsApplicable(ByVal subject As RXObject) As Boolean
        Return XCode(subject, "Cg_Jzb") = 11
    End Function
    Public Overrides Sub GetGripPoints(ByVal entity As Entity, ByVal grips As GripDataCollection, ByVal curViewUnitSize As Double, ByVal gripSize As Integer, ByVal curViewDir As Vector3d, ByVal bitFlags As GetGripPointsFlags)
        Dim l As Line = entity
        Dim d As New CalSteelLine.Data(l)
        Dim tl As Double = l.GetXDataForApplication("Cg_Jzb").AsArray(8).Value
        DrawaSteelLine.TextPoint(tl, d.LEN)
        grips.Add(New LangGripA(l.StartPoint, 0, 0, 0))
        grips.Add(New LangGripA(l.EndPoint, 0, 1, 0))
        grips.Add(New LangGripA(To3d(d.SP + d.N * tl), 1, 0, 0))
    End Sub
    Public Overrides Sub MoveGripPointsAt(ByVal entity As Entity, ByVal grips As GripDataCollection, ByVal offset As Vector3d, ByVal bitFlags As MoveGripPointsFlags)
        Dim l As Line = entity
        For Each g As LangGripA In grips
            If g.UI = 1 Then
                Dim d As New CalSteelLine.Data(l)
                Dim a = l.GetXDataForApplication("Cg_Jzb").AsArray
                a(8) = New TypedValue(1040, To2d(g.GripPoint + offset).GetVectorTo(d.SP).Length)
                l.XData = New ResultBuffer(a)
            ElseIf g.Index = 0 Then
                l.StartPoint += offset
            Else
                l.EndPoint += offset
            End If
        Next
    End Sub
End Class

''' <summary>Wall and stirrup lines ("ds"): one grip at the middle, which moves the line.</summary>
Public Class OverrulelineGrip
    Inherits GripOverrule
    Public Overrides Function IsApplicable(ByVal subject As RXObject) As Boolean
        Return XCode(subject, "ds") >= 0
    End Function
    Public Overrides Sub GetGripPoints(ByVal entity As Entity, ByVal grips As GripDataCollection, ByVal curViewUnitSize As Double, ByVal gripSize As Integer, ByVal curViewDir As Vector3d, ByVal bitFlags As GetGripPointsFlags)
        Dim l As Line = entity
        grips.Add(New LangGripA(l.StartPoint + (l.EndPoint - l.StartPoint) * 0.5, 0, 0, 0))
    End Sub
End Class

''' <summary>Wall blocks ("L"): one grip at the insertion point, which moves the block.</summary>
Public Class Grip_BlockReference
    Inherits GripOverrule
    Public Overrides Function IsApplicable(ByVal subject As RXObject) As Boolean
        Return XCode(subject, "L") >= 0
    End Function
    Public Overrides Sub GetGripPoints(ByVal entity As Entity, ByVal grips As GripDataCollection, ByVal curViewUnitSize As Double, ByVal gripSize As Integer, ByVal curViewDir As Vector3d, ByVal bitFlags As GetGripPointsFlags)
        grips.Add(New LangGripA(CType(entity, BlockReference).Position, 0, 0, 0))
    End Sub
End Class

''' <summary>Table notes (GJFENG code 13): one text a row, as EMtext draws them.</summary>
Public Class MtextExplode
    Inherits TransformOverrule
    Public Overrides Function IsApplicable(ByVal subject As RXObject) As Boolean
        Return XCode(subject, "GJFENG") = 13
    End Function
    Public Overrides Sub Explode(ByVal entity As Entity, ByVal entitySet As DBObjectCollection)
        Dim m As MText = entity
        Dim rows As New List(Of Object())
        EMtext.GJFdata(m, rows)
        If rows.Count = 0 Then
            MyBase.Explode(entity, entitySet)
            Return
        End If
        Dim y = m.Location.Y
        For Each r As String() In CType(rows(0)(1), List(Of String()))
            y -= m.TextHeight * 1.5
            entitySet.Add(New DBText With {.TextString = Join(r.Where(Function(s) s <> "").ToArray, " ").Replace("\P", "+"),
                          .Position = New Point3d(m.Location.X, y, 0), .Height = m.TextHeight, .Layer = m.Layer, .Color = m.Color})
        Next
    End Sub
End Class

''' <summary>Beams (ECadData): the polyline, and its labels and bars as LangPolyline draws them.</summary>
Public Class DrawRulePolyline
    Inherits DrawableOverrule
    Public Overrides Function IsApplicable(ByVal subject As RXObject) As Boolean
        Return XCode(subject, ECadData) >= 0
    End Function
    Public Overrides Function WorldDraw(ByVal drawable As Drawable, ByVal wd As WorldDraw) As Boolean
        MyBase.WorldDraw(drawable, wd)
        Return LangPolyline.WorldDraw(drawable, wd)
    End Function
End Class

''' <summary>Beams (ECadData): LangPolyline's grips. Also the end points of kind 4 bar polylines.</summary>
Public Class OverrulePolylineGrip
    Inherits GripOverrule
    Public Overrides Function IsApplicable(ByVal subject As RXObject) As Boolean
        Return XCode(subject, ECadData) >= 0
    End Function
    Public Overrides Sub GetGripPoints(ByVal entity As Entity, ByVal grips As GripDataCollection, ByVal curViewUnitSize As Double, ByVal gripSize As Integer, ByVal curViewDir As Vector3d, ByVal bitFlags As GetGripPointsFlags)
        LangPolyline.GetGripPoints(entity, grips, curViewUnitSize, gripSize, curViewDir, bitFlags)
    End Sub
    Public Overrides Sub MoveGripPointsAt(ByVal entity As Entity, ByVal grips As GripDataCollection, ByVal offset As Vector3d, ByVal bitFlags As MoveGripPointsFlags)
        For Each g As LangGripA In grips
            LangPolyline.MoveGripPointsAt(entity, g, offset, entity.GetXDataForApplication(ECadData))
        Next
    End Sub

    ''' <summary>
    ''' The two ends of a kind 4 bar: the bar runs from the polyline's first vertex, len along the
    ''' angle cw, and starts at x along it.
    ''' </summary>
    Public Shared Function GetPointS(ByVal pl As Polyline, ByVal x As Double, ByVal len As Double, ByVal cw As Double) As Point3d()
        Dim p0 = pl.GetPoint3dAt(0)
        Dim v As New Vector3d(Math.Cos(cw), Math.Sin(cw), 0)
        Return {p0 + v * x, p0 + v * (x + len)}
    End Function
    ''' <summary>Redraws a kind 4 bar: the bar l, a leg at each end along the turned line x2, and the data rb.</summary>
    Public Shared Sub SetPoly(ByVal pl As Polyline, ByVal l As X_LineD, ByVal x2 As X_LineD, ByVal rb As ResultBuffer)
        Dim leg = New Vector2d(x2.X2 - x2.X1, x2.Y2 - x2.Y1)
        If leg.Length > 0 Then leg = leg / leg.Length * 100
        Dim w = pl.GetStartWidthAt(0)
        While pl.NumberOfVertices > 0
            pl.RemoveVertexAt(0)
        End While
        Dim a As New Point2d(l.X1, l.Y1), b As New Point2d(l.X2, l.Y2)
        pl.AddVertexAt(0, a + leg, 0, w, w)
        pl.AddVertexAt(1, a, 0, w, w)
        pl.AddVertexAt(2, b, 0, w, w)
        pl.AddVertexAt(3, b + leg, 0, w, w)
        pl.XData = rb
    End Sub
End Class

''' <summary>Kind 4 bar polylines: a grip at each end vertex, which moves that vertex.</summary>
Public Class SpecialGrip
    Inherits GripOverrule
    Public Overrides Function IsApplicable(ByVal subject As RXObject) As Boolean
        Return XCode(subject, "Cg_Jzb") = 4
    End Function
    Public Overrides Sub GetGripPoints(ByVal entity As Entity, ByVal grips As GripDataCollection, ByVal curViewUnitSize As Double, ByVal gripSize As Integer, ByVal curViewDir As Vector3d, ByVal bitFlags As GetGripPointsFlags)
        Dim pl As Polyline = entity
        grips.Add(New LangGripA(pl.GetPoint3dAt(0), 0, 0, 0))
        grips.Add(New LangGripA(pl.GetPoint3dAt(pl.NumberOfVertices - 1), 0, pl.NumberOfVertices - 1, 0))
    End Sub
    Public Overrides Sub MoveGripPointsAt(ByVal entity As Entity, ByVal grips As GripDataCollection, ByVal offset As Vector3d, ByVal bitFlags As MoveGripPointsFlags)
        Dim pl As Polyline = entity
        For Each g As LangGripA In grips
            pl.SetPointAt(g.Index, To2d(g.GripPoint + offset))
        Next
    End Sub
End Class

''' <summary>Kind 4 bar polylines: the polyline and its number and spec over the first bar segment.</summary>
Public Class DrawSpecialLine
    Inherits DrawableOverrule
    Public Overrides Function IsApplicable(ByVal subject As RXObject) As Boolean
        Return XCode(subject, "Cg_Jzb") = 4
    End Function
    Public Overrides Function WorldDraw(ByVal drawable As Drawable, ByVal wd As WorldDraw) As Boolean
        MyBase.WorldDraw(drawable, wd)
        Dim pl As Polyline = drawable
        Dim data = CStr(pl.GetXDataForApplication("Cg_Jzb").AsArray(3).Value)
        Dim a = pl.GetPoint2dAt(Math.Min(1, pl.NumberOfVertices - 1)), b = pl.GetPoint2dAt(Math.Min(2, pl.NumberOfVertices - 1))
        Draw_Mtext.DrawText(wd, Expression.GetValue(data, "钢筋编号：") & " " & New JJBiao(data).Text, 250, (a.X + b.X) / 2, (a.Y + b.Y) / 2 + 100, 1)
        Return True
    End Function
End Class

''' <summary>Beams (ECadData): a plain polyline and a text for each label of each wide segment.</summary>
Public Class PolylineExplode
    Inherits TransformOverrule
    Public Overrides Function IsApplicable(ByVal subject As RXObject) As Boolean
        Return XCode(subject, ECadData) >= 0
    End Function
    Public Overrides Sub Explode(ByVal entity As Entity, ByVal entitySet As DBObjectCollection)
        Dim pl As Polyline = entity
        Dim copy As Polyline = pl.Clone()
        copy.XData = NullXData()
        entitySet.Add(copy)
        Dim d As New LangPolyline.LData(pl.GetXDataForApplication(ECadData))
        Dim k = 0
        For i = 0 To pl.NumberOfVertices - 2
            If pl.GetEndWidthAt(i) = 0 Then Continue For
            Dim m As New XLine2D(pl.GetPoint2dAt(i), pl.GetPoint2dAt(i + 1))
            For Each s In {d.ItemTL(k), d.ItemTC(k), d.ItemTR(k), d.ItemTB(k), d.ItemBS(k)}
                If s <> "" Then entitySet.Add(New DBText With {.TextString = s, .Position = To3d(m.Middle), .Height = 300, .Rotation = m.Angle, .Layer = pl.Layer})
            Next
            k += 1
        Next
    End Sub
End Class

''' <summary>Formwork polylines ("c" code 30): the outline and its name at the centre.</summary>
Public Class MBClassDraw
    Inherits DrawableOverrule
    Public Overrides Function IsApplicable(ByVal subject As RXObject) As Boolean
        Return XCode(subject, "c") = 30
    End Function
    Public Overrides Function WorldDraw(ByVal drawable As Drawable, ByVal wd As WorldDraw) As Boolean
        MyBase.WorldDraw(drawable, wd)
        Dim pl As Polyline = drawable
        Dim e = pl.GeometricExtents
        Draw_Mtext.DrawText(wd, CStr(pl.GetXDataForApplication("c").AsArray(2).Value), 250, (e.MinPoint.X + e.MaxPoint.X) / 2, (e.MinPoint.Y + e.MaxPoint.Y) / 2, 1)
        Return True
    End Function
End Class
