' Explodes AutoCAD Line entities that carry a numeric type tag in their XData into polylines and
' DBText labels, and leaves all other lines to the default explode. Explode reads the whole XData
' buffer once and checks element 1 for tag 5, 6, 3 or 11. For a known tag it strips the XData,
' hands the buffer to the matching routine, which adds new entities to entitySet, and then erases
' the source line. Routines 5, 6 and 3 each draw one polyline with hook or bend ends, then place a
' mark, a description and a length text on either side of the line. When Expression.GetJtouS finds
' a segment list in element 3, DrawJtou or DrawJtou2 draw joint marks and per-segment lengths
' instead of one overall length; tag 11 is handled inline with CalSteelLine helpers.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
''' <summary>
''' Holds no state of its own; every result is built from the exploded line and its XData buffer.
''' </summary>
Public Class LineExplode

    Inherits TransformOverrule

    ''' <summary>
    ''' For tagged lines the entities added to entitySet replace the default explode result. The
    ''' length check covers only elements 0 to 4.
    ''' </summary>
    Public Overrides Sub Explode(ByVal entity As Entity, ByVal entitySet As Autodesk.AutoCAD.DatabaseServices.DBObjectCollection)

        ' Implicit narrowing conversion: an entity that is not a Line throws here, so this
        ' overrule can only serve Line objects.
        Dim line As Line = entity
        ' The "*" application name asks for the XData of every registered application in one
        ' buffer. Element 0 is then the application name and element 1 the numeric tag compared
        ' below.
        Dim Value As ResultBuffer = line.GetXDataForApplication("*")
        If Value IsNot Nothing AndAlso Value.AsArray.Length >= 5 AndAlso Value(1).Value = 5 Then
            ' Explode receives the entity open for read; write access is needed to clear its XData
            ' and erase it.
            line.UpgradeOpen()
            ' Value already holds the buffer read above, so the routines still see the data after
            ' it is cleared from the line.
            line.XData = NullXData()
            ExplodeLine_5(line, Value, entitySet)
            line.Erase(True)
            Exit Sub
        ElseIf Value IsNot Nothing AndAlso Value.AsArray.Length >= 5 AndAlso Value(1).Value = 6 Then
            line.UpgradeOpen()
            line.XData = NullXData()
            ExplodeLine_6(line, Value, entitySet)
            line.Erase(True)
            Exit Sub
        ElseIf Value IsNot Nothing AndAlso Value.AsArray.Length >= 5 AndAlso Value(1).Value = 3 Then
            line.UpgradeOpen()
            line.XData = NullXData()
            ExplodeLine_3(line, Value, entitySet)
            line.Erase(True)
            Exit Sub
        ElseIf Value IsNot Nothing AndAlso Value.AsArray.Length >= 5 AndAlso Value(1).Value = 11 Then
            line.UpgradeOpen()
            line.XData = NullXData()
            ' For tag 11, element 7 is a point whose X, Y and Z are the text heights for the
            ' length labels, the first label and the second label. Element 8 is a distance along
            ' the line, and elements from index 9 may hold joint points.
            Dim LineData As New CalSteelLine.Data(line)
            Dim showSpace As Boolean = True
            Dim showSpace2 As Boolean = True
            Dim p0 As Point3d = CType(Value(7).Value, Point3d)
            Dim TL As Double = Value(8).Value
            DrawaSteelLine.TextPoint(TL, LineData.LEN)
            ' First label anchor: TL along the unit direction N from the start point, then 50*K to
            ' the side through R90.
            Dim P2 As Point2d = LineData.SP + LineData.N * (TL) + R90(LineData.N) * (50 * LineData.K)
            Dim t2$ = Value(2).Value
            Expression.RaiseA(t2)
            t2$ = t2 & Value(3).Value
            Dim t$ = Value(4).Value
            ' A trailing "dz" on element 4 moves that text in front of the first label and clears
            ' the second: t="3dz", t2="AB" gives t2="3dzAB" and t="".
            If t.EndsWith("dz") Then
                t = t.Substring(0, t.Length - 2)
                t2 = t & "dz" & t2
                t = ""
            End If
            ' A label is drawn only when its height in p0 exceeds 50, so a height of 50 or less
            ' switches that label off.
            If p0.Y > 50 Then
                Dim tx As DBText = AddText(t2, To3d(P2), p0.Y, To3d(LineData.VP), line.Layer, line.Color, TextHorizontalMode.TextCenter)
                tx.WidthFactor = 0.7
                entitySet.Add(tx)
            End If

            If t <> "" AndAlso p0.Z > 50 Then
                ' The second label sits one step further out: the first label's height plus 10,
                ' scaled by K.
                P2 += R90(LineData.N) * ((p0.Y + 10) * LineData.K)
                Dim tx As DBText = AddText(t, To3d(P2), p0.Z, To3d(LineData.VP), line.Layer, line.Color, TextHorizontalMode.TextCenter)
                tx.WidthFactor = 0.7
                entitySet.Add(tx)
            End If

            ' Length labels go on the opposite side of the line, p0.X+50 scaled by K. ex is kept
            ' so the final segment label gets the same offset.
            Dim ex As Vector2d = R90(LineData.N) * ((p0.X + 50) * LineData.K)
            P2 = LineData.SP - ex

            Dim P1 As Point2d = LineData.SP


            Dim ZJ As Double = CalSteelLine.GetZJ(Value(2).Value)

            Dim JJ As Integer = CalSteelLine.HookLen(Value(5).Value, ZJ)
            Dim HH As Integer = CalSteelLine.HookLen(Value(6).Value, ZJ)
            Dim Arr() As TypedValue = Value.AsArray

            ' Entries from index 9 with type code 1010 (XData 3D points) are joints. X is the
            ' distance from the previous joint along N and Z is the gap width at the joint. P1
            ' tracks the joint on the line and P2 the matching label baseline.
            If Arr.Length > 9 Then
                Dim LJ_JJ As Double = 0
                Dim LJ_N As Integer = 0
                For i% = 9 To Arr.Length - 1
                    If Arr(i).TypeCode = 1010 Then
                        Dim CP As Point3d = CType(Arr(i).Value, Point3d)
                        ' Only the first joint affects showSpace: it is cleared when that joint
                        ' lies closer than 300 to the start.
                        If LJ_N = 0 And CP.X < 300 Then
                            showSpace = False
                        End If
                        P1 += LineData.N * CP.X
                        Dim cls() As Polyline = CalSteelLine.GetPolyline(LineData, P1.X, P1.Y, CP)
                        For j% = 0 To cls.Length - 1
                            cls(j).SetDatabaseDefaults()
                            cls(j).ColorIndex = line.ColorIndex
                            cls(j).Layer = line.Layer
                            entitySet.Add(cls(j))
                        Next

                        If p0.X > 50 Then
                            ' Each length spans from half the previous gap before the previous
                            ' joint to half this gap past this joint, and its text is centred on
                            ' that span. Example: a first joint with X=1000, Z=40 gives l=1020 and
                            ' offset -490. A next joint with X=800, Z=60 gives l=850 and offset
                            ' -395, the middle of -820..30.
                            Dim jj_3 As Double = CP.Z / 2
                            P2 += LineData.N * CP.X
                            Dim l As Integer = CP.X + LJ_JJ + jj_3
                            Dim JJ_A As Double = jj_3 - l / 2
                            LJ_JJ = jj_3
                            If l > 0 Then
                                Dim tx As DBText = AddText(l, To3d(P2 + LineData.N * (JJ_A)), p0.X, To3d(LineData.VP), line.Layer, line.Color, TextHorizontalMode.TextCenter)
                                tx.WidthFactor = 0.7
                                entitySet.Add(tx)
                            End If
                        End If
                        LJ_N += 1
                    End If
                Next


                ' Final segment: distance from the last joint to the end, plus the last half-gap
                ' behind it. Example: 1500 remaining with LJ_JJ=30 gives L1=1530, centred 735 past
                ' P1, the middle of -30..1500.
                Dim EP_P As Vector2d = P1 - LineData.EP
                Dim L1 As Integer = EP_P.Length + LJ_JJ
                ' showSpace2 is cleared when the last joint lies closer than 300 to the end.
                If L1 - LJ_JJ < 300 Then
                    showSpace2 = False
                End If
                Dim JJ_A1 As Double = L1 / 2 - LJ_JJ
                If L1 > 0 Then
                    Dim tx1 As DBText = AddText(L1, To3d(P1 + LineData.N * (JJ_A1) - ex), p0.X, To3d(LineData.VP), line.Layer, line.Color, TextHorizontalMode.TextCenter)
                    tx1.WidthFactor = 0.7
                    entitySet.Add(tx1)
                End If
            Else
                ' Without joints, one label shows the whole line length, placed TL along the
                ' baseline that was reset to SP - ex.
                Dim l As Long = LineData.LEN
                Dim tx As DBText = AddText(l, To3d(P2 + LineData.N * (TL)), p0.X, To3d(LineData.VP), line.Layer, line.Color, TextHorizontalMode.TextCenter)
                tx.WidthFactor = 0.7
                entitySet.Add(tx)
            End If

            ' The bar outline is built from the whole buffer; the two flags pass on the near-start
            ' and near-end checks made above.
            Dim pp As Polyline = CalSteelLine.GetPolyline(LineData, Arr, {showSpace, showSpace2})
            pp.SetDatabaseDefaults()
            pp.ColorIndex = line.ColorIndex
            pp.Layer = line.Layer
            entitySet.Add(pp)
            line.Erase(True)
            Exit Sub

        End If

        ' Lines with no recognised tag, or with fewer than five XData elements, get the default
        ' explode.
        MyBase.Explode(entity, entitySet)
    End Sub

    ''' <summary>
    ''' Tag 5: element 4 is a point whose Y and Z set the start and end hook lengths and whose X
    ''' sets the label extension. Element 3 is the text read by Expression, JJBiao and GetJtouS.
    ''' </summary>
    Private Sub ExplodeLine_5(line As Line, Value As ResultBuffer,
                              entitySet As DBObjectCollection)
        Dim p1 As Point3d = line.StartPoint
        Dim p2 As Point3d = line.EndPoint
        Dim p0 As Point3d = CType(Value(4).Value, Point3d)
        Dim ang As Double = line.Angle
        Dim Vec As Vector3d = p2 - p1
        Dim i% = 1
        ' For lines pointing left or straight down, both branches negate X and Y of Vec and set i
        ' to -1, so text keeps reading left to right and side offsets flip with it. Example: Vec
        ' (-3,4) becomes (3,-4).
        If Vec.X <= 0 And Not (Vec.X = 0 And Vec.Y > 0) Then
            If Vec.X < 0 And Vec.Y > 0 Then
                Vec = New Vector3d(Math.Abs(Vec.X), -Vec.Y, Vec.Z)
            Else
                Vec = New Vector3d(Math.Abs(Vec.X), Math.Abs(Vec.Y), Vec.Z)
            End If
            i = -1
        End If
        Dim pl As New Polyline
        pl.SetDatabaseDefaults()
        pl.Layer = line.Layer
        pl.Color = line.Color
        Dim J = 0
        ' A nonzero p0.Y gives a hook of that length square to the line at the start. Zero falls
        ' back to a fixed hook 175 along the line and 100 to the opposite side.
        If p0.Y <> 0 Then
            pl.AddVertexAt(J, New Point2d(p1.X + p0.Y *
                            Math.Sin(ang) * i,
                            p1.Y - p0.Y * Math.Cos(ang) * i), 0, 35, 35)
        Else
            pl.AddVertexAt(J, New Point2d(p1.X + Math.Cos(ang) * 175 - Math.Sin(ang) * 100 * i,
                                          p1.Y + Math.Sin(ang) * 175 + Math.Cos(ang) * 100 * i), 0, 35, 35)
        End If
        J += 1
        pl.AddVertexAt(J, New Point2d(p1.X, p1.Y), 0, 35, 35)
        J += 1
        pl.AddVertexAt(J, New Point2d(p2.X, p2.Y), 0, 35, 35)
        J += 1
        ' The end hook mirrors the start: length p0.Z, or otherwise 175 back toward the start and
        ' 100 to the side.
        If p0.Z <> 0 Then
            pl.AddVertexAt(J, New Point2d(p2.X + p0.Z * Math.Sin(ang) * i,
                            p2.Y - p0.Z * Math.Cos(ang) * i), 0, 35, 35)
        Else
            pl.AddVertexAt(J, New Point2d(p2.X - Math.Cos(ang) * 175 - Math.Sin(ang) * 100 * i,
                                          p2.Y - Math.Sin(ang) * 175 + Math.Cos(ang) * 100 * i), 0, 35, 35)
        End If
        entitySet.Add(pl)
        Dim Sin As Double = Math.Sin(ang)
        Dim Co As Double = Math.Cos(ang)
        Dim xP As New X_LineD(line)
        ' sp is the label anchor that X_LineD yields after extending by p0.X; all texts below are
        ' placed relative to it.
        xP.Extension(p0.X)
        Dim sp As Double() = xP.SPoint

        Dim s$ = Expression.GetValue(Value(3).Value, "偏距：")

        ' Val of a missing or non-numeric 偏距： value is 0, so t is at least 100. t serves both as
        ' text height and as side spacing.
        Dim t = CInt(Math.Max(Val(s), 100))
        Dim k$ = Expression.GetValue(Value(3).Value, "钢筋编号：")
        Dim t1$ = k
        If t1 <> "" Then
            ' Layout with t=100: the 钢筋编号： mark sits 180 to one side at height 150, the JJBiao
            ' text 40 out at height 50, and the length 140 to the other side at height 100.
            Dim p5 As New Point3d(sp(0) - i * Math.Sin(ang) * (t + 80),
                                  sp(1) + i * Math.Cos(ang) * (t + 80), 0)
            entitySet.Add(AddText(t1, p5, t + 50, Vec, line.Layer, line.Color))
        End If
        Dim obj As New JJBiao(Value(3).Value, False)
        Dim p6 As New Point3d(sp(0) - i * Math.Sin(ang) * 40,
                                  sp(1) + i * Math.Cos(ang) * 40, 0)
        entitySet.Add(AddText(obj.Text2, p6, Math.Abs(t - 50), Vec, line.Layer, line.Color))

        Dim Js = Expression.GetJtouS(Value(3).Value)
        ' When GetJtouS returns a list, joint marks and segment lengths replace the single length.
        ' The 伸缩： value, 0 if absent, is the overlap length.
        If Js IsNot Nothing Then
            Dim JJ = Expression.GetValue(Value(3).Value, "伸缩：")
            Dim jjj As Integer = Val(JJ)
            DrawJtou(line, Co, Sin, jjj, Js, Vec, i, Value, t, entitySet)
        Else
            Dim p9 As New Point3d(sp(0) + i * Math.Sin(ang) * (t + 40),
                                          sp(1) - i * Math.Cos(ang) * (t + 40), 0)
            entitySet.Add(AddText(GetDbLineLength(line), p9, t, Vec, line.Layer, line.Color))

        End If

    End Sub

    ''' <summary>
    ''' Tag 6: elements 4 and 5 describe the start and end bends separately, each as X along the
    ''' line, Y to the side and Z along again. Element 2 is the label extension.
    ''' </summary>
    Private Sub ExplodeLine_6(line As Line, Value As ResultBuffer,
                              entitySet As DBObjectCollection)
        Dim p1 As Point3d = line.StartPoint
        Dim p2 As Point3d = line.EndPoint
        Dim p0 As Point3d = CType(Value(4).Value, Point3d)
        Dim xP As New X_LineD(line)
        Dim ang As Double = line.Angle
        Dim Sin As Double = Math.Sin(ang)
        Dim Co As Double = Math.Cos(ang)
        Dim i% = 1
        Dim Vec As Vector3d = xP.GetVec(i)


        Dim pl As New Polyline
        pl.SetDatabaseDefaults()
        pl.Layer = line.Layer
        pl.Color = line.Color
        Dim J = 0

        Dim p0X, p0Y, p0Z As Double
        p0X = p0.X : p0Y = p0.Y : p0Z = p0.Z
        ' X and Z only take effect when Y is nonzero. Example: for a line along +X from (0,0) and
        ' the point (50,200,100), po=(-50,0), pt=(-50,200) and pz=(-150,200); vertices are added
        ' as pz, pt, start, end.
        If p0Y <> 0 Then
            Dim po() As Double = {p1.X - p0X * Co, p1.Y - p0X * Sin}
            Dim pt As New Point2d(po(0) - p0Y * Sin, po(1) + p0Y * Co)
            If p0Z <> 0 Then
                Dim pz As New Point2d(pt.X - p0Z * Co, pt.Y - p0Z * Sin)
                pl.AddVertexAt(J, pz, 0, 35, 35)
                J += 1
            End If
            pl.AddVertexAt(J, pt, 0, 35, 35)
            J += 1

        End If

        pl.AddVertexAt(J, New Point2d(p1.X, p1.Y), 0, 35, 35)
        J += 1
        pl.AddVertexAt(J, New Point2d(p2.X, p2.Y), 0, 35, 35)
        Dim ps0 As Point3d = CType(Value(5).Value, Point3d)
        p0X = ps0.X : p0Y = ps0.Y : p0Z = ps0.Z
        ' J already indexes the end vertex, so each end bend vertex increments it before the add;
        ' its X and Z run outward past the end point.
        If p0Y <> 0 Then
            J += 1
            Dim po() As Double = {p2.X + p0X * Co, p2.Y + p0X * Sin}
            Dim pt As New Point2d(po(0) - p0Y * Sin, po(1) + p0Y * Co)
            pl.AddVertexAt(J, pt, 0, 35, 35)
            If p0Z <> 0 Then
                J += 1
                Dim pz As New Point2d(pt.X + p0Z * Co, pt.Y + p0Z * Sin)
                pl.AddVertexAt(J, pz, 0, 35, 35)
            End If
        End If
        entitySet.Add(pl)
        xP.Extension(Value(2).Value)
        Dim sp As Double() = xP.SPoint

        Dim s$ = Expression.GetValue(Value(3).Value, "偏距：")

        Dim t = CInt(Math.Max(Val(s), 100))

        Dim k$ = Expression.GetValue(Value(3).Value, "钢筋编号：")
        Dim t1$ = k
        If t1 <> "" Then
            Dim p5 As New Point3d(sp(0) - i * Math.Sin(ang) * (t + 80),
                                  sp(1) + i * Math.Cos(ang) * (t + 80), 0)
            entitySet.Add(AddText(t1, p5, t + 50, Vec, line.Layer, line.Color))
        End If
        Dim obj As New JJBiao(Value(3).Value, False)
        Dim p6 As New Point3d(sp(0) - i * Math.Sin(ang) * 40,
                                  sp(1) + i * Math.Cos(ang) * 40, 0)
        entitySet.Add(AddText(obj.Text2, p6, Math.Abs(t - 50), Vec, line.Layer, line.Color))

        ' Labels follow the ExplodeLine_5 layout, but joints go to DrawJtou2, which can add the
        ' bend lengths from elements 4 and 5 to the segment labels.
        Dim Js = Expression.GetJtouS(Value(3).Value)
        If Js IsNot Nothing Then
            Dim JJ = Expression.GetValue(Value(3).Value, "伸缩：")
            Dim jjj As Integer = Val(JJ)
            DrawJtou2(line, Co, Sin, jjj, Js, Vec, i, Value, t, entitySet)
        Else
            Dim p9 As New Point3d(sp(0) + i * Math.Sin(ang) * (t + 40),
                                          sp(1) - i * Math.Cos(ang) * (t + 40), 0)
            entitySet.Add(AddText(GetDbLineLength(line), p9, t, Vec, line.Layer, line.Color))
        End If

    End Sub

    ''' <summary>
    ''' Walks from the line start through the segment lengths in Ls. With Len 0, each joint gets a
    ''' cross mark 150 wide. Otherwise a stroke 100 wide and Len long is drawn back from the joint,
    ''' 50 to the side, and the next segment is measured from the start of that overlap.
    ''' </summary>
    Private Sub DrawJtou(Line As Line, Co As Double, Si As Double, Len As Integer, Ls As List(Of Integer),
                         pp As Vector3d, p As Integer, Value As ResultBuffer, H As Integer,
                         entitySet As DBObjectCollection)

        Dim sp As Point3d = Line.StartPoint
        Dim p0 As New Point2d(sp.X, sp.Y)
        Dim p1 As New Point2d(sp.X + 50 * Si, sp.Y - 50 * Co)
        ' pj1 is the label baseline, H+50 to the side chosen by p; each segment label is centred
        ' between its old and new positions.
        Dim pj1 As New Point3d(sp.X + (H + 50) * Si * p, sp.Y - (H + 50) * Co * p, 0)
        For Each i% In Ls
            Dim pl As New Polyline
            pl.SetDatabaseDefaults()
            pl.Layer = Line.Layer
            pl.Color = Line.Color
            ' p0 stays on the line while p1 runs 50 to the side, so the Len 0 mark spans from 50
            ' on one side to 50 on the other.
            p0 = New Point2d(p0.X + i * Co, p0.Y + i * Si)
            If Len = 0 Then
                p1 = New Point2d(p1.X + i * Co, p1.Y + i * Si)
                pl.AddVertexAt(0, New Point2d(p0.X - 50 * Si, p0.Y + 50 * Co), 0, 150, 150)
                pl.AddVertexAt(1, p1, 0, 150, 150)
            Else
                p1 = New Point2d(p1.X + i * Co, p1.Y + i * Si)
                Dim p2 As New Point2d(p1.X - Len * Co, p1.Y - Len * Si)
                pl.AddVertexAt(0, p1, 0, 100, 100)
                pl.AddVertexAt(1, p2, 0, 100, 100)
                p1 = p2
                p0 = New Point2d(p0.X - Len * Co, p0.Y - Len * Si)
            End If
            entitySet.Add(pl)
            Dim pp1 As Point3d = pj1
            pj1 += New Vector3d(i * Co, i * Si, 0)
            Dim xx As New X_LineD(pp1, pj1)
            Dim x0() As Double = xx.Middle

            entitySet.Add(AddText(i, New Point3d(x0(0), x0(1), 0), H, pp, Line.Layer, Line.Color, TextHorizontalMode.TextCenter))
            If Len > 0 Then pj1 = New Point3d(pj1.X - Len * Co, pj1.Y - Len * Si, 0)
        Next

        ' The rest of the line runs from the last overlap start p0 to the end point, and Long
        ' rounds its length. Example: a 10000 line along +X with Ls={6000}, Len=500, H=100 and p=1
        ' gives label 6000 at (3000,-150); p0 moves to 5500, and L=4500 is centred at (7750,-150).
        Dim xP As New X_LineD(p0, Line.EndPoint)
        Dim L As Long = xP.Length
        Dim pr As New Point3d(pj1.X + L * 0.5 * Co, pj1.Y + L * 0.5 * Si, 0)

        entitySet.Add(AddText(L, pr, H, pp, Line.Layer, Line.Color, TextHorizontalMode.TextCenter))

    End Sub
    ''' <summary>
    ''' Same walk and strokes as DrawJtou, but the baseline stays on the line and each text is
    ''' offset by H+50 afterward. It also prints bracketed totals that add the start and end bend
    ''' lengths.
    ''' </summary>
    Private Sub DrawJtou2(Line As Line, Co As Double, Si As Double, Len As Integer, Ls As List(Of Integer),
                         pp As Vector3d, p As Integer, Value As ResultBuffer, H As Integer,
                         entitySet As DBObjectCollection)

        Dim sp As Point3d = Line.StartPoint
        Dim p0 As New Point2d(sp.X, sp.Y)
        Dim p1 As New Point2d(sp.X + 50 * Si, sp.Y - 50 * Co)


        Dim pj1 As Point3d = sp

        Dim obj As New JJBiao(Value(3).Value, False)
        Dim ZJ As Integer = obj.ZJ1


        ' LJ is the start bend's straight length (hypotenuse of X and Y plus |Z|) minus YanShen
        ' times the bar size ZJ. It is computed only for nonzero Y; otherwise it stays 0 and no
        ' bracket is drawn.
        If Ls.Count > 0 Then
            Dim LJ As Long = 0

            Dim sp1 As Point3d = CType(Value(4).Value, Point3d)
            If sp1.Y <> 0 Then
                LJ = Math.Abs(Math.Sqrt(Math.Pow(sp1.X, 2) + Math.Pow(sp1.Y, 2)))
                LJ += Math.Abs(sp1.Z)
                LJ -= CalSteelLine.YanShen(sp1) * ZJ
            End If
            For j As Integer = 0 To Ls.Count - 1
                Dim i As Long = Ls(j)
                Dim pl As New Polyline

                pl.SetDatabaseDefaults()
                pl.Layer = Line.Layer
                pl.Color = Line.Color
                p0 = New Point2d(p0.X + i * Co, p0.Y + i * Si)
                If Len = 0 Then
                    p1 = New Point2d(p1.X + i * Co, p1.Y + i * Si)
                    pl.AddVertexAt(0, New Point2d(p0.X - 50 * Si, p0.Y + 50 * Co), 0, 150, 150)
                    pl.AddVertexAt(1, p1, 0, 150, 150)
                Else
                    p1 = New Point2d(p1.X + i * Co, p1.Y + i * Si)
                    Dim p2 As New Point2d(p1.X - Len * Co, p1.Y - Len * Si)
                    pl.AddVertexAt(0, p1, 0, 100, 100)
                    pl.AddVertexAt(1, p2, 0, 100, 100)
                    p1 = p2
                    p0 = New Point2d(p0.X - Len * Co, p0.Y - Len * Si)
                End If
                entitySet.Add(pl)
                Dim pp1 As Point3d = pj1
                pj1 += New Vector3d(i * Co, i * Si, 0)
                Dim xx As New X_LineD(pp1, pj1)
                Dim x0() As Double = xx.Middle
                x0(0) += (H + 50) * Si * p
                x0(1) -= (H + 50) * Co * p
                entitySet.Add(AddText(i, New Point3d(x0(0), x0(1), 0), H, pp, Line.Layer, Line.Color, TextHorizontalMode.TextCenter))

                If j = 0 And LJ > 0 Then
                    ' + binds tighter than &, so the sum is formed before concatenation: i=6000,
                    ' LJ=350 gives "(6350)", placed a further H+30 out.
                    Dim t3 = "(" & i + LJ & ")"
                    x0(0) += (H + 30) * Si * p
                    x0(1) -= (H + 30) * Co * p
                    entitySet.Add(AddText(t3, New Point3d(x0(0), x0(1), 0), H, pp, Line.Layer, Line.Color, TextHorizontalMode.TextCenter))
                End If

                If Len > 0 Then pj1 = New Point3d(pj1.X - Len * Co, pj1.Y - Len * Si, 0)

            Next

        End If

        ' The last segment label is centred between the last overlap start and the line end.
        Dim xP As New X_LineD(p0, Line.EndPoint)
        Dim L As Long = xP.Length

        Dim sp0() As Double = xP.Middle
        sp0(0) += (H + 50) * Si * p
        sp0(1) -= (H + 50) * Co * p

        Dim x As Point3d = New Point3d(sp0(0), sp0(1), 0)

        entitySet.Add(AddText(L, x, H, pp, Line.Layer, Line.Color, TextHorizontalMode.TextCenter))

        ' The bracketed end total is drawn only when the line has joints.
        If Ls.Count > 0 Then
            Dim LJ As Long = 0

            Dim sp1 As Point3d = CType(Value(5).Value, Point3d)
            ' The end deduction depends on shape: with X=0 it is 2*ZJ, plus another 2*ZJ if Z>0;
            ' otherwise 0.5*ZJ each. Example with ZJ=20: (0,300,0) gives 260 and (0,300,100) gives
            ' 320.
            If sp1.Y <> 0 Then
                LJ = Math.Abs(Math.Sqrt(Math.Pow(sp1.X, 2) + Math.Pow(sp1.Y, 2)))
                LJ += sp1.Z
                If sp1.X = 0 Then
                    LJ -= 2 * ZJ
                    If sp1.Z > 0 Then
                        LJ -= 2 * ZJ
                    End If
                Else
                    LJ -= 0.5 * ZJ
                    If sp1.Z > 0 Then
                        LJ -= 0.5 * ZJ
                    End If

                End If
            End If

            If LJ > 0 Then
                Dim t3 = "(" & L + LJ & ")"
                sp0(0) += (H + 30) * Si * p
                sp0(1) -= (H + 30) * Co * p
                entitySet.Add(AddText(t3, New Point3d(sp0(0), sp0(1), 0), H, pp, Line.Layer, Line.Color, TextHorizontalMode.TextCenter))
            End If

        End If

    End Sub

    ''' <summary>
    ''' Tag 3: same direction flip as tag 5, but hooks are drawn only for nonzero p0.Y and p0.Z,
    ''' with no default hook. Labels anchor near the line's middle instead of an extended point.
    ''' </summary>
    Private Sub ExplodeLine_3(line As Line, Value As ResultBuffer, entitySet As DBObjectCollection)

        Dim p1 As Point3d = line.StartPoint
        Dim p2 As Point3d = line.EndPoint
        Dim p0 As Point3d = CType(Value(4).Value, Point3d)
        Dim ang As Double = line.Angle
        Dim Vec As Vector3d = p2 - p1

        Dim i% = 1
        If Vec.X <= 0 And Not (Vec.X = 0 And Vec.Y > 0) Then
            If Vec.X < 0 And Vec.Y > 0 Then
                Vec = New Vector3d(Math.Abs(Vec.X), -Vec.Y, Vec.Z)
            Else
                Vec = New Vector3d(Math.Abs(Vec.X), Math.Abs(Vec.Y), Vec.Z)
            End If
            i = -1
        End If
        Dim pl As New Polyline
        pl.SetDatabaseDefaults()
        pl.Layer = line.Layer
        pl.Color = line.Color
        Dim J = 0
        ' J advances only when a start hook is added, so the start point is vertex 0 or vertex 1.
        If p0.Y <> 0 Then
            pl.AddVertexAt(J, New Point2d(p1.X + p0.Y *
                            Math.Sin(ang) * i,
                            p1.Y - p0.Y * Math.Cos(ang) * i), 0, 35, 35)
            J += 1
        End If

        pl.AddVertexAt(J, New Point2d(p1.X, p1.Y), 0, 35, 35)
        J += 1
        pl.AddVertexAt(J, New Point2d(p2.X, p2.Y), 0, 35, 35)

        If p0.Z <> 0 Then
            J += 1
            pl.AddVertexAt(J, New Point2d(p2.X + p0.Z * Math.Sin(ang) * i,
                             p2.Y - p0.Z * Math.Cos(ang) * i), 0, 35, 35)
        End If

        entitySet.Add(pl)
        Dim Sin As Double = Math.Sin(ang)
        Dim Co As Double = Math.Cos(ang)

        Dim xP As New X_LineD(p1.X, p1.Y, p2.X, p2.Y)
        Dim Me0() As Double = xP.Middle
        Dim mxx = p0.X * Co * 0.5
        Dim my = p0.X * Sin * 0.5
        Dim p5 As New Point3d(Me0(0) - my, Me0(1) + mxx, 0)

        Dim obj As New JJBiao(Value(3).Value, False)

        Dim JJ = obj.JJ
        ' Element 2 is a count passed with p0.X and JJBiao's JJ to GetQuantity; the result
        ' prefixes the description text.
        Dim kZu% = Value(2).Value
        Dim Kin As Boolean = line.ColorIndex = 1
        Dim k = GetQuantity(p0.X, JJ, kZu)
        ' p7 anchors every label: the line middle moved 250 along the line, with i choosing the
        ' reading direction.
        Dim p7() As Double = {Me0(0) + Math.Cos(ang) * 250 * i, Me0(1) + Math.Sin(ang) * 250 * i}

        Dim ts$ = Expression.GetValue(Value(3).Value, "偏距：")

        ' Same rule as ExplodeLine_5: t is at least 100 and serves as both height and spacing.
        Dim t = CInt(Math.Max(Val(ts), 100))
        Dim t1$ = Expression.GetValue(Value(3).Value, "钢筋编号：")

        If t1 <> "" Then
            Dim p9 As New Point3d(p7(0) - i * Math.Sin(ang) * (t + 80),
                                  p7(1) + i * Math.Cos(ang) * (t + 80), 0)
            entitySet.Add(AddText(t1, p9, t + 50, Vec, line.Layer, line.Color))
        End If


        Dim p8 As New Point3d(p7(0) - i * Math.Sin(ang) * 40,
                                  p7(1) + i * Math.Cos(ang) * 40, 0)
        entitySet.Add(AddText(k & obj.Text, p8, Math.Abs(t - 50), Vec, line.Layer, line.Color))

        Dim JS As List(Of Integer) = Expression.GetJtouS(Value(3).Value)
        ' A joint list from element 3 goes to DrawJtou with the 伸缩： overlap; otherwise the overall
        ' length is printed on the far side.
        If JS IsNot Nothing Then
            Dim js_L As Integer = Val(Expression.GetValue(Value(3).Value, "伸缩："))
            DrawJtou(line, Co, Sin, js_L, JS, Vec, i, Value, t, entitySet)
        Else
            Dim p9 As New Point3d(p7(0) + i * Math.Sin(ang) * (t + 40),
                                          p7(1) - i * Math.Cos(ang) * (t + 40), 0)
            entitySet.Add(AddText(GetDbLineLength(line), p9, t, Vec, line.Layer, line.Color))

        End If

    End Sub
End Class
