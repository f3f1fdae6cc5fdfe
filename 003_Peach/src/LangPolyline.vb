' Draws annotation text and rebar marks beside the wide segments of a lightweight polyline,
' supplies grips for editing them, and keeps the annotation strings as extended data on that
' polyline. WorldDraw and GetGripPoints each rebuild an LData from the polyline's XData and walk
' its segments. They count only segments with nonzero width, so the running count is the LData
' item index, and zero-width segments own no item. MoveGripPointsAt branches on the grip kind that
' GetGripPoints and AddGpoint assign. Kind 0 moves or merges vertices and keeps the LData items in
' step. Kinds 1 to 5 pull nearby TEXT entities into a label slot, and kind 6 rewrites one rebar
' label. Every change is written back through GetXData, and LData can also render its content as
' export strings.
Option Explicit
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.Runtime
Imports System.Windows.Forms
Imports System.Runtime.InteropServices.Marshal
Imports System.IO.File
Imports System.Text.RegularExpressions
Imports System.Math

''' <summary>
''' All members are shared; the only per-polyline state is the XData that LData reads and writes, so
''' every draw or grip call starts from what is stored on the entity.
''' </summary>
Public Class LangPolyline
    ''' <summary>
    ''' A segment whose direction angle from Vector2d.Angle lies in the half-open range from RodA1
    ''' up to RodA2 gets XV = -1. That reverses both the perpendicular label offsets and the text
    ''' direction vector for the segment; every other angle uses XV = 1.
    ''' </summary>
    Public Const RodA1 As Double = 2.356194490192345
    Public Const RodA2 As Double = 5.497787143782138

    ''' <summary>
    ''' On Error Resume Next lets drawing carry on past any statement that fails, for example an
    ''' LData built from absent XData, instead of throwing out of the draw call; the function
    ''' returns True on every path.
    ''' </summary>
    Public Shared Function WorldDraw(ByVal drawable As Drawable, ByVal wd As WorldDraw) As Boolean
        On Error Resume Next
        Dim ln As Polyline = CType(drawable, Polyline)
        Dim n As Integer = ln.NumberOfVertices
        ' Fewer than three vertices means no annotations at all; MoveGripPointsAt, GetData and
        ' GetData2 use the same threshold.
        If n < 3 Then Return True
        Dim rb As ResultBuffer = ln.GetXDataForApplication(ECadData)
        Dim LData As New LData(rb)
        Dim I As Integer
        I = 0
        For i1 As Integer = 0 To n - 2
            Dim W As Double = ln.GetEndWidthAt(i1)
            If W = 0 Then Continue For
            Dim SP As Point2d = ln.GetPoint2dAt(i1)
            Dim EP As Point2d = ln.GetPoint2dAt(i1 + 1)
            '绘制
            TextInPoint(SP, EP, W, LData, I, wd)
            I += 1
        Next
        Return True
    End Function

    ''' <summary>
    ''' Draws all labels of LData item i for one segment: TL near the start vertex, TR near the end
    ''' vertex, TC and TB centred on the midpoint on the same side, the Byan lines on the opposite
    ''' side, and finally the rebar marks in colour 1.
    ''' </summary>
    Private Shared Sub TextInPoint(ByVal SP As Point2d, ByVal EP As Point2d, ByVal W As Double, ByVal V As LData, ByVal i As Integer, ByVal wd As WorldDraw)
        ' Offsets are measured from the segment centreline, so half the width puts labels just
        ' outside the drawn band.
        W *= 0.5
        Dim AG As Double = SP.GetVectorTo(EP).Angle
        Dim SAG As Double = Sin(AG)
        Dim CAG As Double = Cos(AG)
        Dim XV As Integer = If(AG >= RodA1 And AG < RodA2, -1, 1)
        Using ts As New TextStyle
            ts.TextSize = 300
            ts.FileName = "smt.shx"
            ts.BigFontFileName = "cnb.shx"
            ts.XScale = 0.7
            ' The text direction is the segment vector multiplied by XV, so flipped segments get
            ' text running from end to start.
            Dim StrV As Double = (EP.X - SP.X) * XV
            Dim StrH As Double = (EP.Y - SP.Y) * XV

            'TL
            Dim s50 As String = V.ItemTL(i)
            ' TL sits (W+10) out along the left normal (-sin, cos) times XV. When XV is -1 the
            ' text runs backwards from its insertion point, so the point is pushed forward by the
            ' measured text length and the text ends at the start vertex, lying over the segment.
            If s50 <> "" Then
                Dim v50x As Double = SP.X - SAG * (W + 10) * XV
                Dim v50y As Double = SP.Y + CAG * (W + 10) * XV
                If XV = -1 Then
                    Dim LentText As Double = TextLen(ts, s50, wd)
                    v50x += CAG * LentText
                    v50y += SAG * LentText
                End If
                wd.Geometry.Text(New Point3d(v50x, v50y, 0), New Vector3d(0, 0, 1), New Vector3d(StrV, StrH, 1), s50, False, ts)
            End If
            'TR
            Dim s60 As String = V.ItemTR(i)
            ' TR mirrors TL. With XV = 1 the text runs forward, so it is pulled back by its length
            ' so that it ends at the end vertex; with XV = -1 it already runs back over the
            ' segment.
            If s60 <> "" Then
                Dim v60x As Double = EP.X - SAG * (W + 10) * XV
                Dim v60y As Double = EP.Y + CAG * (W + 10) * XV
                If XV = 1 Then
                    Dim LentText As Double = TextLen(ts, s60, wd)
                    v60x -= CAG * LentText
                    v60y -= SAG * LentText
                End If
                wd.Geometry.Text(New Point3d(v60x, v60y, 0), New Vector3d(0, 0, 1), New Vector3d(StrV, StrH, 1), s60, False, ts)
            End If
            'TC
            Dim EPX As Double = (SP.X + EP.X) * 0.5
            Dim EPY As Double = (SP.Y + EP.Y) * 0.5
            Dim s70 As String = V.ItemTC(i)
            If s70 <> "" Then
                Dim v70x As Double = EPX - SAG * (W + 150) * XV
                Dim v70y As Double = EPY + CAG * (W + 150) * XV
                ' Moving back half the text length in the reading direction centres the text on
                ' the midpoint; for example, 600-wide text with XV = 1 starts 300 before the
                ' midpoint.
                Dim LentText As Double = TextLen(ts, s70, wd) * 0.5
                v70x -= (CAG * LentText) * XV
                v70y -= (SAG * LentText) * XV
                wd.Geometry.Text(New Point3d(v70x, v70y, 0), New Vector3d(0, 0, 1), New Vector3d(StrV, StrH, 1), s70, False, ts)
            End If
            'TB
            Dim s80 As String = V.ItemTB(i)
            If s80 <> "" Then
                ' TB uses the same centring as TC, but 500 beyond the half width instead of 150.
                Dim v80x As Double = EPX - SAG * (W + 500) * XV
                Dim v80y As Double = EPY + CAG * (W + 500) * XV
                Dim LentText As Double = TextLen(ts, s80, wd) * 0.5
                v80x -= (CAG * LentText) * XV
                v80y -= (SAG * LentText) * XV
                wd.Geometry.Text(New Point3d(v80x, v80y, 0), New Vector3d(0, 0, 1), New Vector3d(StrV, StrH, 1), s80, False, ts)
            End If
            ' V(i) uses the default property ItemB, so each comma-separated part of the Byan item
            ' becomes one line on the side opposite TL, TR, TC and TB.
            Dim AR() As String = V(i)
            If AR IsNot Nothing Then
                Dim v90x As Double = EPX + SAG * (W + 310) * XV
                Dim v90y As Double = EPY - CAG * (W + 310) * XV
                For Each s90 As String In AR
                    Dim LentText As Double = TextLen(ts, s90, wd) * 0.5
                    Dim v90x2 As Double = v90x - (CAG * LentText) * XV
                    Dim v90y2 As Double = v90y - (SAG * LentText) * XV
                    wd.Geometry.Text(New Point3d(v90x2, v90y2, 0), New Vector3d(0, 0, 1), New Vector3d(StrV, StrH, 1), s90, False, ts)
                    ' The 300 step equals the text size set above, so each following line sits one
                    ' text height further from the segment.
                    v90x += (SAG * 300) * XV
                    v90y -= (CAG * 300) * XV
                Next
            End If
            '钢筋信息
            ts.TextSize = 150
            Dim Ar0 As String() = V.ItemK(i)
            If Ar0 IsNot Nothing Then
                ' Saves the current sub-entity colour so the rebar marks can be drawn in colour 1
                ' and the previous colour restored after the loop.
                Dim cl As Integer = wd.SubEntityTraits.Color
                wd.SubEntityTraits.Color = 1
                For Each sK As String In Ar0
                    ' Each rebar entry is "position,length[,label]"; entries with fewer than two
                    ' fields draw nothing.
                    Dim SS As String() = Split(sK, ",")
                    If SS.Length < 2 Then Continue For
                    Dim Vak As Double = Val(SS(0))
                    ' The anchor point lies Vak from the segment start along the segment direction
                    ' multiplied by XV.
                    Dim x As Double = SP.X + CAG * Vak * XV
                    Dim y As Double = SP.Y + SAG * Vak * XV
                    ' The half length of the mark is derived from the stored length: 400 gives
                    ' 400*0.5+50 = 250, while anything under 50, such as 30, becomes 200 and then
                    ' 150.
                    Dim L As Double = Val(SS(1)) : If L < 50 Then L = 200
                    L *= 0.5 : L += 50
                    ' The bent outline is drawn only when a label exists and the half width
                    ' exceeds 50; r = W-20 keeps it 20 inside the band edge.
                    If SS.Length > 2 And W > 50 Then
                        Dim r As Double = W - 20
                        Dim x1 As Double = x - SAG * r * XV
                        Dim y1 As Double = y + CAG * r * XV
                        Dim x3 As Double = x + SAG * r * XV
                        Dim y3 As Double = y - CAG * r * XV
                        ' The six vertices go outward end on the x1 side at -(L+2r+200), corner on
                        ' the x1 side at -(L+2r), across to the x3 side at -L, along to +L, back
                        ' to the x1 side at +(L+2r), and out to +(L+2r+200). For example, W=100
                        ' and L=250 give r=80 and stations -610, -410, -250, 250, 410, 610.
                        Dim x50 As Double = x1 - CAG * (L + 2 * r + 200) * XV
                        Dim y50 As Double = y1 - SAG * (L + 2 * r + 200) * XV
                        Dim x60 As Double = x1 - CAG * (L + 2 * r) * XV
                        Dim y60 As Double = y1 - SAG * (L + 2 * r) * XV
                        Dim x70 As Double = x3 - CAG * L * XV
                        Dim y70 As Double = y3 - SAG * L * XV
                        Dim x80 As Double = x3 + CAG * L * XV
                        Dim y80 As Double = y3 + SAG * L * XV
                        Dim x90 As Double = x1 + CAG * (L + 2 * r) * XV
                        Dim y90 As Double = y1 + SAG * (L + 2 * r) * XV
                        Dim x100 As Double = x1 + CAG * (L + 2 * r + 200) * XV
                        Dim y100 As Double = y1 + SAG * (L + 2 * r + 200) * XV
                        Using F As New Polyline
                        F.AddVertexAt(0, New Point2d(x50, y50), 0, 10, 10)
                        F.AddVertexAt(1, New Point2d(x60, y60), 0, 10, 10)
                        F.AddVertexAt(2, New Point2d(x70, y70), 0, 10, 10)
                        F.AddVertexAt(3, New Point2d(x80, y80), 0, 10, 10)
                        F.AddVertexAt(4, New Point2d(x90, y90), 0, 10, 10)
                        F.AddVertexAt(5, New Point2d(x100, y100), 0, 10, 10)
                        ' Draws from vertex 0 across 5 segments, which covers all six vertices; F
                        ' is a temporary polyline used only for drawing and is disposed by the
                        ' Using block.
                        wd.Geometry.Polyline(F, 0, 5)
                        End Using

                        ' The label position is the local offset (RX, RH) rotated by the segment
                        ' angle about the anchor point, so it sits 75 to the right of the segment
                        ' direction at RX; unlike the other offsets it is not multiplied by XV.
                        ' GetGripPoints places the kind 6 grip at the same RX on the centreline.
                        Dim RX As Double = (L + 2 * r) : Dim RH As Double = -75
                        Dim TX As Double = RX * CAG - RH * SAG + x : Dim TH As Double = RH * CAG + RX * SAG + y
                        wd.Geometry.Text(New Point3d(TX, TH, 0), New Vector3d(0, 0, 1), New Vector3d(StrV, StrH, 1), SS(2), False, ts)
                    End If

                    ' Draws three cross ticks across the full width on each side of the anchor, at
                    ' distances L, L+50 and L+100; with L=250 they fall at ±250, ±300 and ±350.
                    Dim x50a As Double = x - SAG * W * XV
                    Dim y50a As Double = y + CAG * W * XV
                    Dim x60a As Double = x + SAG * W * XV
                    Dim y60a As Double = y - CAG * W * XV
                    Dim x70a As Double = CAG * L * XV
                    Dim y70a As Double = SAG * L * XV
                    Dim x80a As Double = CAG * 50 * XV
                    Dim y80a As Double = SAG * 50 * XV
                    Dim x50b As Double = x50a - x70a
                    Dim y50b As Double = y50a - y70a
                    Dim x60b As Double = x60a - x70a
                    Dim y60b As Double = y60a - y70a
                    For k As Integer = 0 To 2
                        wd.Geometry.WorldLine(New Point3d(x50b, y50b, 0), New Point3d(x60b, y60b, 0))
                        ' The k < 2 test stops the points from advancing after the third tick.
                        If k < 2 Then
                            x50b -= x80a : y50b -= y80a
                            x60b -= x80a : y60b -= y80a
                        End If
                    Next
                    Dim x50c As Double = x50a + x70a
                    Dim y50c As Double = y50a + y70a
                    Dim x60c As Double = x60a + x70a
                    Dim y60c As Double = y60a + y70a
                    For k As Integer = 0 To 2
                        wd.Geometry.WorldLine(New Point3d(x50c, y50c, 0), New Point3d(x60c, y60c, 0))
                        If k < 2 Then
                            x50c += x80a : y50c += y80a
                            x60c += x80a : y60c += y80a
                        End If
                    Next
                Next
                ' Restores the caller's colour so later geometry in this draw is not tinted.
                wd.SubEntityTraits.Color = cl
            End If
        End Using
    End Sub

    '文字长度
    Private Shared Function TextLen(ByVal Type As TextStyle, ByVal txt As String, ByVal wd As WorldDraw) As Double
        ' The width of the string's extents box under this style; callers apply it along the
        ' segment direction to shift insertion points.
        Dim ts As Extents2d = Type.ExtentsBox(txt, False, False, wd)
        Return ts.MaxPoint.X - ts.MinPoint.X
    End Function

    '虚拟点
    Public Shared Sub GetGripPoints(ByVal [line] As Polyline, ByVal grips As GripDataCollection, ByVal curViewUnitSize As Double, ByVal gripSize As Integer, ByVal curViewDir As Vector3d, ByVal bitFlags As GetGripPointsFlags)
        ' LF counts the segments with positive start width and is the LData item index carried by
        ' every label grip and rebar grip added here.
        Dim LF As Integer = 0
        Dim LData As New LData([line].GetXDataForApplication(ECadData))
        Dim n As Integer = [line].NumberOfVertices
        For k As Integer = 0 To n - 1 '生成线上的虚拟点
            Dim p3d As Point3d = [line].GetPoint3dAt(k)
            ' Each vertex gets a kind 0 grip whose index is the vertex number; MoveGripPointsAt
            ' treats these as vertex drags.
            grips.Add(New LangGripA(p3d, 0, k, 0))
            '生成宽度的虚拟点
            If k <= n - 2 AndAlso [line].GetStartWidthAt(k) > 0 Then
                Dim L As Boolean = True
                Dim R As Boolean = True
                ' The first segment gets no TL grip and the last gets no TR grip; AddGpoint adds a
                ' TC grip only when both are allowed, which means only on middle segments.
                If k = 0 Then L = False
                If k = n - 2 Then R = False
                Dim W As Double = [line].GetStartWidthAt(k)
                AddGpoint([line].GetPoint2dAt(k), [line].GetPoint2dAt(k + 1), grips, k, LF, L, R, W)
                Dim AR() As String = LData.ItemK(LF)
                If AR IsNot Nothing Then
                    Dim SP As Point2d = [line].GetPoint2dAt(k)
                    Dim EP As Point2d = [line].GetPoint2dAt(k + 1)
                    W *= 0.5
                    Dim AG As Double = SP.GetVectorTo(EP).Angle
                    Dim SAG As Double = Sin(AG)
                    Dim CAG As Double = Cos(AG)
                    Dim XV As Integer = If(AG >= RodA1 And AG < RodA2, -1, 1)
                    For i1 As Integer = 0 To AR.Length - 1
                        Dim SS As String() = Split(AR(i1), ",")
                        If SS.Length < 2 Then Continue For
                        Dim Vak As Double = Val(SS(0))
                        Dim x As Double = SP.X + CAG * Vak * XV
                        Dim y As Double = SP.Y + SAG * Vak * XV
                        Dim Lg As Double = Val(SS(1)) : If Lg < 50 Then Lg = 200
                        Lg *= 0.5 : Lg += 50
                        ' The half width must exceed 50, as in drawing, but no label field is
                        ' required here, so an entry with just a position and length still gets a
                        ' kind 6 grip through which a label can be added.
                        If W > 50 Then
                            Dim r0 As Double = W - 20
                            Dim RX As Double = Lg + 2 * r0
                            Dim TX As Double = RX * CAG + x
                            Dim TH As Double = RX * SAG + y
                            ' The grip sits RX along the segment direction from the rebar anchor,
                            ' on the centreline, and carries the entry's index within the item
                            ' plus the item index LF.
                            grips.Add(New LangGripA(New Point3d(TX, TH, 0), 6, i1, LF))
                        End If
                    Next
                End If
                ' LF advances only for segments that received label grips, keeping it in step with
                ' the LData items.
                LF += 1
            End If
        Next
    End Sub
  
    ''' <summary>
    ''' Applies one grip drag to the polyline. The XData is passed separately and every change goes
    ''' back through line.XData. v50 is the end width of the segment that starts at the grip's
    ''' index, and it is forced to 0 for rebar grips.
    ''' </summary>
    Public Shared Sub MoveGripPointsAt(ByVal line As Polyline, ByVal GP As LangGripA, ByVal offset As Vector3d, ByVal Xdata As ResultBuffer)
        Dim newVertexPosition As Point3d = GP.GripPoint + offset
        Dim n As Integer = line.NumberOfVertices
        Dim v50 As Double = If(GP.UI < 6, line.GetEndWidthAt(GP.Index), 0)
        ' On polylines with fewer than three vertices, any grip simply moves the vertex at its
        ' index, and no XData is touched.
        If n < 3 Then
            line.SetPointAt(GP.Index, New Point2d(newVertexPosition.X, newVertexPosition.Y))
            Return
        End If
        If GP.UI = 0 Then
            ' The dragged point is passed through Positive of the line from vertex 1 to vertex 2
            ' and compared with p1.X. A result beyond p1.X cancels the move, and one within 50 of
            ' it deletes vertex 0 instead.
            If GP.Index = 0 Then  '起始点位置调整
                Dim p1 As Point3d = line.GetPoint3dAt(1)
                Dim YX0 As New XLine2D(p1, line.GetPoint3dAt(2))
                Dim New0 As Point2d = YX0.Positive(New Point2d(newVertexPosition.X, newVertexPosition.Y))
                If New0.X > p1.X Then Return
                Dim LData As New LData(Xdata)
                If (p1.X - New0.X) < 50 Then
                    ' A zero-width first segment owns no item, so item 0 belongs to the next
                    ' segment, which is about to become first. Only its TL and TC are cleared,
                    ' matching the fact that first segments get no TL or TC grips; otherwise the
                    ' first segment's own item is removed with the vertex.
                    If v50 = 0 Then
                        LData.ItemTL(0) = ""
                        LData.ItemTC(0) = ""
                    Else
                        LData.RemoveAt(0)
                    End If
                    line.XData = LData.GetXData
                    line.RemoveVertexAt(0) : Return
                End If
                ' Len1 - Len0 is how far the dragged vertex moved away from p1. MoveKouAllAt
                ' shifts item 0's rebar positions by that amount and drops those closer than 100
                ' to either end of Len1. For example, dragging from 1000 to 1200 shifts each
                ' position by +200 and keeps only 100 to 1100.
                Dim Len0 As Double = New XLine2D(p1, GP.GripPoint).Length
                Dim Len1 As Double = New XLine2D(p1, newVertexPosition).Length
                LData.MoveKouAllAt(0, Len1 - Len0, Len1)
                line.XData = LData.GetXData
            ElseIf GP.Index = n - 1 Then '终点点位置调整
                Dim p2 As Point3d = line.GetPoint3dAt(GP.Index - 1)
                Dim YX0 As New XLine2D(p2, line.GetPoint3dAt(GP.Index - 2))
                Dim New0 As Point2d = YX0.Positive(New Point2d(newVertexPosition.X, newVertexPosition.Y))
                If New0.X > p2.X Then Return
                Dim LData As New LData(Xdata)
                If (p2.X - New0.X) < 50 Then
                    If line.GetStartWidthAt(GP.Index - 1) = 0 Then
                        LData.ItemTR(LData.LastItem) = ""
                        LData.ItemTC(LData.LastItem) = ""
                    Else
                        LData.RemoveAt(LData.LastItem)
                    End If
                    line.XData = LData.GetXData
                    line.RemoveVertexAt(GP.Index) : Return
                End If
                Dim Len As Double = New XLine2D(p2, newVertexPosition).Length
                ' Positions count from the segment start, which does not move here, so the shift
                ' is 0 and only entries outside 100 to Len-100 are dropped.
                LData.MoveKouAllAt(LData.FujaS.Count - 1, 0, Len)
                line.XData = LData.GetXData
            Else '中间调整 
                ' A middle vertex is tested against the line through its neighbours. A result
                ' before p2 cancels the move, within 50 of p2 merges with the previous vertex,
                ' within 50 of p3 merges with the next vertex, and anything else moves the vertex
                ' normally.
                Dim p2 As Point3d = line.GetPoint3dAt(GP.Index - 1)
                Dim p3 As Point3d = line.GetPoint3dAt(GP.Index + 1)

                Dim YX0 As New XLine2D(p2, p3)
                Dim New0 As Point2d = YX0.Positive(New Point2d(newVertexPosition.X, newVertexPosition.Y))
                If New0.X < p2.X Then Return
                If (New0.X - p2.X) < 50 Then
                    Dim LData As New LData(Xdata)
                    ' Merging toward the previous vertex happens only when the segment starting at
                    ' the dragged vertex is wide; otherwise the drag is dropped with nothing
                    ' changed.
                    If v50 > 0 Then
                        ' At index 1, vertex 1 moves onto vertex 0's position and vertex 0 is
                        ' removed. Item 0 loses TL and TC because its segment becomes the first
                        ' one.
                        If GP.Index = 1 Then
                            LData.ItemTL(0) = "" : LData.ItemTC(0) = ""
                            Dim p4 As Point2d = line.GetPoint2dAt(0)
                            line.SetPointAt(1, p4)
                            line.RemoveVertexAt(0)
                        Else
                            ' FindItem maps the vertex to its LData item, which inherits TL from
                            ' the preceding item before that item is removed. Removing the higher
                            ' vertex index first leaves the lower index valid.
                            Dim li As Integer = FindItem(line, GP.Index)
                            LData.ItemTL(li) = LData.ItemTL(li - 1) : LData.RemoveAt(li - 1)
                            line.RemoveVertexAt(GP.Index) : line.RemoveVertexAt(GP.Index - 1)
                        End If
                        line.XData = LData.GetXData
                    End If
                    Return
                End If

                Dim YX1 As New XLine2D(p2, p3)
                ' p3 goes through the same Positive call, so a drop beyond the next vertex cancels
                ' the move.
                Dim New1 As Point2d = YX1.Positive(New Point2d(p3.X, p3.Y))
                If New0.X > New1.X Then Return
                If (New1.X - New0.X) < 50 Then
                    Dim LData As New LData(Xdata)
                    ' This merge applies only when the segment starting at the dragged vertex has
                    ' zero width.
                    If line.GetEndWidthAt(GP.Index) = 0 Then
                        If GP.Index = (n - 2) Then
                            ' When the dragged vertex starts the second-to-last segment, the last
                            ' item loses TR and TC and the vertex takes the last vertex's place,
                            ' which is then removed.
                            LData.ItemTR(LData.LastItem) = "" : LData.ItemTC(LData.LastItem) = ""
                            Dim p4 As Point2d = line.GetPoint2dAt(GP.Index + 1)
                            line.SetPointAt(GP.Index, p4)
                            line.RemoveVertexAt(GP.Index + 1)
                        Else
                            Dim li As Integer = FindItem(line, GP.Index)
                            ' Item li inherits TR from the following item before that item is
                            ' removed, and again the higher vertex index is removed first.
                            LData.ItemTR(li) = LData.ItemTR(li + 1) : LData.RemoveAt(li + 1)
                            line.RemoveVertexAt(GP.Index + 1) : line.RemoveVertexAt(GP.Index)
                        End If
                        line.XData = LData.GetXData
                    End If
                    Return
                End If
            End If
            ' Reached by every vertex drag that was neither cancelled nor merged; the end-vertex
            ' cases have already adjusted the rebar data at this point.
            line.SetPointAt(GP.Index, New Point2d(newVertexPosition.X, newVertexPosition.Y))
        ElseIf GP.UI < 6 Then
            ' Label grips pick up the TEXT found at the drop point and store it in the item GP.LF.
            ' Finding nothing yields "", which clears that slot.
            Dim LData As New LData(Xdata)
            Select Case (GP.UI)
                Case 1
                    Dim Str As String = FindText(newVertexPosition)
                    LData.ItemTL(GP.LF) = Str
                Case 2
                    Dim Str As String = FindText(newVertexPosition)
                    LData.ItemTR(GP.LF) = Str
                Case 3
                    Dim Str As String = FindText(newVertexPosition)
                    LData.ItemTC(GP.LF) = Str
                Case 4
                    Dim Str As String = FindText(newVertexPosition)
                    LData.ItemTB(GP.LF) = Str
                Case 5
                    ' The Byan grip collects every TEXT along the whole drag path, joined with
                    ' commas, which WorldDraw later splits into one line each.
                    Dim Str As String = FindText(GP.GripPoint, newVertexPosition)
                    LData.ItemBS(GP.LF) = Str
            End Select
            line.XData = LData.GetXData
        Else '编辑钢筋
            Dim LData As New LData(Xdata)
            ' The picked text passes through Symbol and LGjing. When LJ.SL is 0 the label is
            ' removed; otherwise it is rebuilt from SL, ToSymbol(JB) and ZJ, and then written to
            ' entry GP.Index of item GP.LF.
            Dim S0 As String = Symbol(FindText(newVertexPosition))
            Dim LJ As New LGjing(S0, False)
            If LJ.SL = 0 Then S0 = "" Else S0 = LJ.SL & ToSymbol(LJ.JB) & LJ.ZJ
            LData.ChangTextAt(GP.LF, GP.Index, S0)
            line.XData = LData.GetXData
        End If
    End Sub

    ''' <summary>
    ''' Converts a vertex index n into an LData item index by counting wide segments (nonzero end
    ''' width) until reaching the first wide segment that starts at n or n-1. With end widths 0,
    ''' 300, 300, 0, 300 and n = 4, segments 1 and 2 are counted, 3 is skipped, and 4 matches,
    ''' returning 2. If nothing matches, the total count of wide segments is returned.
    ''' </summary>
    Private Shared Function FindItem(ByVal Line As Polyline, ByVal n As Integer) As Integer
        Dim n1 As Integer = Line.NumberOfVertices
        If n1 < 3 Then Return 0
        Dim I As Integer = 0
        For i1 As Integer = 0 To n1 - 2
            Dim W As Double = Line.GetEndWidthAt(i1)
            If W = 0 Then Continue For
            If i1 = n OrElse (n - 1) = i1 Then Return I
            I += 1
        Next
        Return I
    End Function

    ''' <summary>
    ''' Adds the label grips for one wide segment, with inx as the segment index and lk as the item
    ''' index, using the same half-width and XV flip as the drawing. Kind 1 sits W+150 out near the
    ''' start and 100 inward, kind 2 mirrors it near the end, kind 3 sits W+300 out at the midpoint,
    ''' kind 4 sits W+650 out, and kind 5 sits W+50 out on the opposite side.
    ''' </summary>
    Private Shared Sub AddGpoint(ByVal SP As Point2d, ByVal EP As Point2d, ByVal grips As GripDataCollection, ByVal inx As Integer, ByVal lk As Integer, ByVal isL As Boolean, ByVal isR As Boolean, ByVal W As Double)
        W *= 0.5
        Dim AG As Double = SP.GetVectorTo(EP).Angle
        Dim SAG As Double = Sin(AG)
        Dim CAG As Double = Cos(AG)
        Dim XV As Integer = If(AG >= RodA1 And AG < RodA2, -1, 1)

        Dim x50 As Double, y50 As Double
        If isL = True Then
            '左
            Dim x10 As Double = SP.X - SAG * (W + 150) * XV
            Dim y10 As Double = SP.Y + CAG * (W + 150) * XV
            x50 = x10 + CAG * 100 * XV
            y50 = y10 + SAG * 100 * XV
            grips.Add(New LangGripA(New Point3d(x50, y50, 0), 1, inx, lk))
        End If
        If isR = True Then
            '右
            Dim x10 As Double = EP.X - SAG * (W + 150) * XV
            Dim y10 As Double = EP.Y + CAG * (W + 150) * XV
            Dim x60 As Double = x10 - CAG * 100 * XV
            Dim y60 As Double = y10 - SAG * 100 * XV
            grips.Add(New LangGripA(New Point3d(x60, y60, 0), 2, inx, lk))
        End If
        Dim EPX As Double = (SP.X + EP.X) * 0.5
        Dim EPY As Double = (SP.Y + EP.Y) * 0.5
        If isL And isR Then
            Dim x70 As Double = EPX - SAG * (W + 300) * XV
            Dim y70 As Double = EPY + CAG * (W + 300) * XV
            grips.Add(New LangGripA(New Point3d(x70, y70, 0), 3, inx, lk))
        End If
        Dim x80 As Double = EPX - SAG * (W + 650) * XV
        Dim y80 As Double = EPY + CAG * (W + 650) * XV
        grips.Add(New LangGripA(New Point3d(x80, y80, 0), 4, inx, lk))
        Dim x90 As Double = EPX + SAG * (W + 50) * XV
        Dim y90 As Double = EPY - CAG * (W + 50) * XV
        grips.Add(New LangGripA(New Point3d(x90, y90, 0), 5, inx, lk))
    End Sub

    '找出文字内容
    Public Shared Function FindText(ByVal pt As Point3d) As String
        ' Searches a 200 by 200 square centred on the point and returns the first TEXT found, or
        ' "".
        Dim ps As New Point3dCollection()
        ps.Add(New Point3d(pt.X - 100, pt.Y - 100, 0))
        ps.Add(New Point3d(pt.X - 100, pt.Y + 100, 0))
        ps.Add(New Point3d(pt.X + 100, pt.Y + 100, 0))
        ps.Add(New Point3d(pt.X + 100, pt.Y - 100, 0))
        Dim SEL As SelectionSet = Sele(ps)
        If SEL Is Nothing Then Return ""
        Using trans As Transaction = CAD_Transaction
            ' Only the first object of the selection set is read, so when several texts overlap
            ' the square, the selection order decides which one is used.
            If Not IsDBNull(SEL(0)) Then
                Dim AA As DBText = trans.GetObject(SEL(0).ObjectId, OpenMode.ForRead)
                Return AA.TextString
            End If
        End Using
        Return ""
    End Function

    Public Shared Function FindText(ByVal SP As Point3d, ByVal EP As Point3d) As String
        ' Builds a band 140 wide along the drag path. The corners are set ±70 in Y from the
        ' coordinates of ln1 and then rotated by the drag angle about the drag's start point;
        ' every TEXT inside or crossing the band is appended, separated by commas.
        Dim ln As New XLine2D(SP, EP)
        Dim ln1 As XLine2D = ln.Positive
        Dim p1 As New Point2d(ln1.X1, ln1.Y1 - 70)
        Dim p2 As New Point2d(ln1.X1, ln1.Y1 + 70)
        Dim p3 As New Point2d(ln1.X2, ln1.Y1 + 70)
        Dim p4 As New Point2d(ln1.X2, ln1.Y1 - 70)
        Dim ag As Double = ln.Angle
        Dim cos0 As Double = Cos(ag) : Dim sin0 As Double = Sin(ag)
        p1 = Geometry.Rotation(p1, ln.StartPoint, sin0, cos0)
        p2 = Geometry.Rotation(p2, ln.StartPoint, sin0, cos0)
        p3 = Geometry.Rotation(p3, ln.StartPoint, sin0, cos0)
        p4 = Geometry.Rotation(p4, ln.StartPoint, sin0, cos0)

        Dim ps As New Point3dCollection()
        ps.Add(New Point3d(p1.X, p1.Y, 0)) : ps.Add(New Point3d(p2.X, p2.Y, 0))
        ps.Add(New Point3d(p3.X, p3.Y, 0)) : ps.Add(New Point3d(p4.X, p4.Y, 0))

        Dim SEL As SelectionSet = Sele(ps)
        If SEL Is Nothing Then Return ""
        Dim ST As String = ""
        ' The transaction is only read from and is disposed without a commit.
        Using trans As Transaction = CAD_Transaction
            For Each shx As SelectedObject In SEL
                If Not IsDBNull(shx) Then
                    Dim AA As DBText = trans.GetObject(shx.ObjectId, OpenMode.ForRead)
                    ST &= If(ST = "", "", ",") & AA.TextString
                End If
            Next
        End Using
        Return ST
    End Function

    '选择对象
    Public Shared Function Sele(ByVal PS As Point3dCollection) As SelectionSet
        ' DXF group 0 filters on entity type, so only single-line TEXT is selected, which the
        ' DBText casts in both FindText overloads rely on.
        Dim Qr(0) As TypedValue : Qr.SetValue(New TypedValue(0, "text"), 0)
        Dim Sf As SelectionFilter = New SelectionFilter(Qr)
        Dim Res As PromptSelectionResult = CAD_Editor.SelectCrossingPolygon(PS, Sf)
        If Res.Status = PromptStatus.OK Then
            Dim SEL As SelectionSet = Res.Value
            ' An empty result is turned into Nothing so callers need a single check.
            If SEL.Count = 0 Then Return Nothing
            Return SEL
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Holds one item per wide segment in six parallel lists: LZuS for TL, RZuS for TR, CZuS for
    ''' TC, CBaS for TB, Byan for the comma-separated lines below the segment, and FujaS for rebar
    ''' entries. The lists can differ in length, so every indexer returns "" or Nothing out of range
    ''' and every setter ignores it.
    ''' </summary>
    Public Structure LData
        ''' <summary>
        ''' X, H1 and H2 are stored together as a single point value in the XData.
        ''' </summary>
        Public X, H1, H2 As Double
        Public JiZong As String
        Public LZuS, RZuS, CZuS, CBaS, Byan, FujaS As List(Of String)
        
        ''' <summary>
        ''' Each list is trimmed only if it is long enough, so a shorter list keeps its items; a
        ''' negative index does nothing.
        ''' </summary>
        Public Sub RemoveAt(ByVal i As Integer)
            If i < 0 Then Return
            If i < LZuS.Count Then LZuS.RemoveAt(i)
            If i < RZuS.Count Then RZuS.RemoveAt(i)
            If i < CZuS.Count Then CZuS.RemoveAt(i)
            If i < CBaS.Count Then CBaS.RemoveAt(i)
            If i < Byan.Count Then Byan.RemoveAt(i)
            If i < FujaS.Count Then FujaS.RemoveAt(i)
        End Sub

        ''' <summary>
        ''' Shifts each rebar position of item i by mL and drops entries landing below 100 or above
        ''' Ln-100, as well as entries with fewer than two fields. For example, "150,400|900,300"
        ''' with mL = -100 and Ln = 1000 becomes "800,300".
        ''' </summary>
        Public Sub MoveKouAllAt(ByVal i As Integer, ByVal mL As Double, ByVal Ln As Double)
            If i < 0 Then Return
            If i >= FujaS.Count Then Return
            If ItemKS(i) = "" Then Return
            Dim s0 As String = ""
            Dim FR() As String = ItemK(i)
            If FR Is Nothing Then Return
            For Each st As String In FR
                Dim ss As String() = Split(st, ",")
                If ss.Length >= 2 Then
                    Dim Val0 As Double = Val(ss(0)) + mL
                    If Val0 < 100 Then Continue For
                    If Val0 > (Ln - 100) Then Continue For
                    ' Assigning the Double to a String element uses Visual Basic's implicit
                    ' conversion back to text.
                    ss(0) = Val0 : st = Join(ss, ",")
                    s0 &= If(s0 = "", "", "|") & st
                End If
            Next
            ItemKS(i) = s0
        End Sub

        ''' <summary>
        ''' Sets or strips the label of rebar entry f within item i and rebuilds the item. For
        ''' example, "200,400|600,300" with f = 1 and DT = "A" becomes "200,400|600,300,A", and DT =
        ''' "" leaves only position and length; entries with fewer than two fields are dropped.
        ''' </summary>
        Public Sub ChangTextAt(ByVal i As Integer, ByVal f As Integer, ByVal DT As String)
            If i < 0 Then Return
            If i >= FujaS.Count Then Return
            If ItemKS(i) = "" Then Return
            Dim s0 As String = ""
            Dim FR() As String = ItemK(i)
            If FR Is Nothing Then Return
            For i1 As Integer = 0 To FR.Length - 1
                Dim st As String = FR(i1)
                Dim ss As String() = Split(st, ",")
                If ss.Length >= 2 Then
                    If f = i1 Then
                        If DT = "" Then
                            ReDim Preserve ss(1)
                        Else
                            ReDim Preserve ss(2) : ss(2) = DT
                        End If
                    End If
                    st = Join(ss, ","c)
                    s0 &= If(s0 = "", "", "|") & st
                End If
            Next
            ItemKS(i) = s0
        End Sub

        ''' <summary>
        ''' Reads fixed positions that match GetXData's order: the application name and the integer
        ''' occupy positions 0 and 1, so the data starts at position 2.
        ''' </summary>
        Public Sub New(ByVal xdata As ResultBuffer)
            Byan = New List(Of String)
            LZuS = New List(Of String)
            RZuS = New List(Of String)
            CZuS = New List(Of String)
            CBaS = New List(Of String)
            FujaS = New List(Of String)
            JiZong = xdata(2).Value
            Dim vs As Object = xdata(3).Value
            ' When no point is stored, the default Point3d gives zeros for X, H1 and H2.
            Dim VA As Point3d = If(vs Is Nothing, Nothing, CType(vs, Point3d))
            X = VA.X : H1 = VA.Y : H2 = VA.Z
            Dim s1 As String = xdata(4).Value
            Dim s02 As String = xdata(5).Value
            Dim s03 As String = xdata(6).Value
            Dim s04 As String = xdata(7).Value
            ' Split always yields at least one element, so each list has at least one item even
            ' for an empty string.
            LZuS.AddRange(Split(s1, "|"c))
            RZuS.AddRange(Split(s02, "|"c))
            CZuS.AddRange(Split(s03, "|"c))
            CBaS.AddRange(Split(s04, "|"c))
            Dim sB5 As String = xdata(8).Value
            Byan.AddRange(Split(sB5, "|"c))
            Dim sB6 As String = xdata(9).Value
            FujaS.AddRange(Split(sB6, "|"c))
        End Sub

        ''' <summary>
        ''' Creates n empty items in every list, with an empty JiZong and zero X, H1 and H2.
        ''' </summary>
        Public Sub New(ByVal n As Integer)
            JiZong = ""
            Byan = New List(Of String)
            LZuS = New List(Of String)
            RZuS = New List(Of String)
            CZuS = New List(Of String)
            CBaS = New List(Of String)
            FujaS = New List(Of String)
            X = 0 : H1 = 0 : H2 = 0
            For i As Integer = 0 To n - 1
                LZuS.Add("") : RZuS.Add("") : CZuS.Add("") : CBaS.Add("") : Byan.Add("") : FujaS.Add("")
            Next
        End Sub

        ''' <summary>
        ''' Writes the layout that the XData constructor reads back by position, so any new field
        ''' must be added to both in the same order.
        ''' </summary>
        Public Function GetXData() As ResultBuffer
            Dim rb As New ResultBuffer
            rb.Add(New TypedValue(1001, ECadData))
            rb.Add(New TypedValue(1070, 14))
            rb.Add(New TypedValue(1000, JiZong))
            rb.Add(New TypedValue(1010, New Point3d(X, H1, H2)))
            Dim s1 As String = Join(LZuS.ToArray, "|")
            Dim s02 As String = Join(RZuS.ToArray, "|")
            Dim s03 As String = Join(CZuS.ToArray, "|")
            Dim s04 As String = Join(CBaS.ToArray, "|")
            rb.Add(New TypedValue(1000, s1))
            rb.Add(New TypedValue(1000, s02))
            rb.Add(New TypedValue(1000, s03))
            rb.Add(New TypedValue(1000, s04))
            Dim sB5 As String = Join(Byan.ToArray, "|")
            rb.Add(New TypedValue(1000, sB5))
            Dim sb6 As String = Join(FujaS.ToArray, "|")
            rb.Add(New TypedValue(1000, sb6))
            Return rb
        End Function

        ''' <summary>
        ''' Only LZuS's count decides the last item; the other lists may be longer or shorter.
        ''' </summary>
        Public ReadOnly Property LastItem As Integer
            Get
                Return LZuS.Count - 1
            End Get
        End Property

        ''' <summary>
        ''' Because this is the default property, V(i) in TextInPoint reads the Byan item split on
        ''' commas. An empty item reads as Nothing, and assigning Nothing clears it.
        ''' </summary>
        Default Public Property ItemB(ByVal i As Integer) As String()
            Get
                If i < 0 OrElse i >= Byan.Count Then Return Nothing
                Dim ss As String = Byan(i)
                If ss = "" Then Return Nothing
                Return Split(ss, ",")
            End Get
            Set(ByVal value As String())
                If i < 0 Then Return
                If i >= Byan.Count Then Return
                If value Is Nothing Then
                    Byan(i) = ""
                Else
                    Byan(i) = Join(value, ",")
                End If
            End Set
        End Property

        Public Property ItemBS(ByVal i As Integer) As String
            Get
                If i < 0 OrElse i >= Byan.Count Then Return ""
                Dim ss As String = Byan(i)
                If ss = "" Then Return ""
                Return ss
            End Get
            Set(ByVal value As String)
                If i < 0 Then Return
                If i >= Byan.Count Then Return
                Byan(i) = value
            End Set
        End Property

        ''' <summary>
        ''' ItemTL, ItemTR, ItemTC and ItemTB share one rule: reads out of range give "" and writes
        ''' out of range are ignored.
        ''' </summary>
        Public Property ItemTL(ByVal i As Integer) As String
            Get
                If i < 0 OrElse i >= LZuS.Count Then Return ""
                Return LZuS(i)
            End Get
            Set(ByVal value As String)
                If i < 0 Then Return
                If i >= LZuS.Count Then Return
                LZuS(i) = value
            End Set
        End Property
        Public Property ItemTR(ByVal i As Integer) As String
            Get
                If i < 0 OrElse i >= RZuS.Count Then Return ""
                Return RZuS(i)
            End Get
            Set(ByVal value As String)
                If i < 0 Then Return
                If i >= RZuS.Count Then Return
                RZuS(i) = value
            End Set
        End Property
        Public Property ItemTC(ByVal i As Integer) As String
            Get
                If i < 0 OrElse i >= CZuS.Count Then Return ""
                Return CZuS(i)
            End Get
            Set(ByVal value As String)
                If i < 0 Then Return
                If i >= CZuS.Count Then Return
                CZuS(i) = value
            End Set
        End Property
        Public Property ItemTB(ByVal i As Integer) As String
            Get
                If i < 0 OrElse i >= CBaS.Count Then Return ""
                Return CBaS(i)
            End Get
            Set(ByVal value As String)
                If i < 0 Then Return
                If i >= CBaS.Count Then Return
                CBaS(i) = value
            End Set
        End Property
        ''' <summary>
        ''' An item's rebar entries are separated by "|", and each entry is
        ''' "position,length[,label]"; an empty item reads as Nothing.
        ''' </summary>
        Public Property ItemK(ByVal i As Integer) As String()
            Get
                If i < 0 OrElse i >= FujaS.Count Then Return Nothing
                Dim ss As String = FujaS(i)
                If ss = "" Then Return Nothing
                Return Split(ss, "|")
            End Get
            Set(ByVal value As String())
                If i < 0 Then Return
                If i >= FujaS.Count Then Return
                If value Is Nothing Then
                    FujaS(i) = ""
                Else
                    FujaS(i) = Join(value, "|")
                End If
            End Set
        End Property
        Public Property ItemKS(ByVal i As Integer) As String
            Get
                If i < 0 OrElse i >= FujaS.Count Then Return ""
                Dim ss As String = FujaS(i)
                If ss = "" Then Return ""
                Return ss
            End Get
            Set(ByVal value As String)
                If i < 0 Then Return
                If i >= FujaS.Count Then Return
                FujaS(i) = value
            End Set
        End Property

        ''' <summary>
        ''' Builds the export string. Ldd collects, in order: an optional lead-in (vertex 0
        ''' projected onto segment 1 when segment 1 is wide), then for each wide segment its gap
        ''' from the previous wide segment's end (except the first) and its own length, and finally
        ''' a tail distance. LC collects one offset per gap.
        ''' </summary>
        Public Function GetData(ByVal L As Polyline) As String
            Dim st As String = ""
            Dim n As Integer = L.NumberOfVertices
            If n < 3 Then Return ""
            ' B is True when the first segment has zero width, meaning the sequence starts with a
            ' lead-in value.
            Dim B As Boolean = L.GetEndWidthAt(0) = 0

            Dim LC As New List(Of String), Ldd As New List(Of String)
            Dim F As XLine2D = Nothing
            For I As Integer = 0 To n - 2
                Dim W0 As Double = L.GetEndWidthAt(I)
                If W0 = 0 Then Continue For
                Dim SP As Point2d = L.GetPoint2dAt(I)
                Dim EP As Point2d = L.GetPoint2dAt(I + 1)
                Dim F1 As New XLine2D(SP, EP)
                F1.Width = W0
                If I = 1 Then
                    Dim r As Point2d = L.GetPoint2dAt(I - 1)
                    r = F1.GetClosestPointTo(r)
                    Dim F99 As New XLine2D(SP, r)
                    ' Assigning the Double length to a Long rounds to the nearest whole number,
                    ' with halves going to the even neighbour.
                    Dim W80 As Long = F99.Length
                    Ldd.Add(W80)
                End If
                If F IsNot Nothing Then
                    Dim JYX1 As Integer = 0
                    Dim F0 As New XLine2D(SP, F.EndPoint)
                    Dim Ldd0 As Long = F0.Length
                    Ldd.Add(Ldd0)
                    ' For parallel neighbours, the offset is SP.Y minus the Y of the previous end
                    ' point passed through Positive; offsets within ±10 count as 0, and
                    ' non-parallel neighbours always give 0.
                    If F1.IsParallelTo(F, 1) Then
                        Dim p5 As Point2d = F.EndPoint
                        p5 = F1.Positive(p5)
                        JYX1 = SP.Y - p5.Y
                        If Math.Abs(JYX1) <= 10 Then JYX1 = 0
                    End If
                    LC.Add(JYX1)
                End If
                Dim L60 As Long = F1.Length
                Ldd.Add(L60)
                ' When segment n-3 is wide, the last vertex is projected onto it as the tail and
                ' the loop stops, so segment n-2 is never measured on its own.
                If I = (n - 3) Then
                    Dim rx As Point2d = L.GetPoint2dAt(I + 2)
                    rx = F1.GetClosestPointTo(rx)
                    Dim F98 As New XLine2D(EP, rx)
                    Dim W81 As Long = F98.Length
                    Ldd.Add(W81)
                    Exit For
                End If
                F = F1
            Next
            Dim s80 As String = Join(Ldd.ToArray, ",")
            ' Each group has the shape ,(values)">"()". For example, lengths 500 and 3000 give
            ' ,(500,3000)">"()".
            st &= String.Format(",({0})"">""(", s80)
            st &= ")"""

            Dim s81 As String = Join(LC.ToArray, ",")
            st &= String.Format(",({0})""Y""(", s81)
            st &= ")"""
            s81 = If(B = True, "1", "0")
            st &= String.Format(",({0})""G""(", s81)
            st &= ")"""

            ' Zeros in JiZong are written as the letter O.
            st &= String.Format(",""{0}""(", JiZong.Replace("0", "O"))
            st &= ")"""

            Dim SM1 As String = Symbol(Join(LZuS.ToArray, "|"))
            Dim SM2 As String = Symbol(Join(RZuS.ToArray, "|"))
            Dim SM3 As String = Symbol(Join(CZuS.ToArray, "|"))
            Dim SM4 As String = Symbol(Join(CBaS.ToArray, "|"))
            st &= String.Format(",""{0}""(", SM1)
            st &= ")"""
            st &= String.Format(",""{0}""(", SM2)
            st &= ")"""
            st &= String.Format(",""{0}""(", SM3)
            st &= ")"""
            st &= String.Format(",""{0}""(", SM4)
            st &= ")"""

            Dim SAR() As String = Byan.ToArray
            For i As Integer = 0 To SAR.Length - 1
                SAR(i) = Symbol(SAR(i)).WLM("Split", ",")
            Next
            Dim SM5 As String = Join(SAR, "|")
            st &= String.Format(",""{0}""(", SM5)
            st &= ")"""

            ' Commas in the rebar entries become "|", so positions, lengths and labels all end up
            ' in one "|"-separated run.
            st &= String.Format(",""{0}""(", Symbol(Join(FujaS.ToArray, "|").Replace(",", "|")))
            st &= ")"""
            Return st
        End Function

        ''' <summary>
        ''' Returns the first prefix from the listed set followed by digits and an optional A, for
        ''' example "KL12A" from "KL12A(3)", or "" when there is none.
        ''' </summary>
        Public Function GetMame() As Object
            If Regex.IsMatch(JiZong, "(A|B|FJ|KL|L|LA|LB|Q|WA|WB|Z)\d+A?") Then
                Dim rx As Match = Regex.Match(JiZong, "(A|B|FJ|KL|L|LA|LB|Q|WA|WB|Z)\d+A?")
                Return rx.Value
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Returns a sort key of (category &lt;&lt; 24) + number, so the category dominates as long
        ''' as the number stays below 2^24. The number is 2 followed by the digits after the first
        ''' "L"; for example, "KL12(2)" gives category 0 and 212, so the key is 212.
        ''' </summary>
        Public Function SortData() As Integer
            Dim A As Integer = 2
            If Regex.IsMatch(JiZong, "KL(\d+[^A-Za-z]|\d+$)") Then
                A = 0
            ElseIf Regex.IsMatch(JiZong, "KL.+A\b") Then
                A = 1
            ElseIf Regex.IsMatch(JiZong, "(CTJ|CZT|ZT|Z)") Then
                A = 5
            ElseIf Regex.IsMatch(JiZong, "(LL|L)") Then
                ' This test matches any string containing an "L", so the next branch applies only
                ' to strings with a "T" and no "L".
                A = 4
            ElseIf Regex.IsMatch(JiZong, "(LT|L)") OrElse Regex.IsMatch(JiZong, "(TL|LL(?!L)|LT(?!L)|T)") Then
                A = 3
            End If
            Dim B As Integer = 2
            Dim N9 As Integer = 0
            Dim K1 As Boolean = False
            Do While N9 < JiZong.Length
                Dim ch As Char = JiZong(N9)
                N9 += 1
                ' Only the first digit run after the first "L" is read; a non-digit ends it, and
                ' with no "L" the number stays 2.
                If K1 = False AndAlso ch = "L"c Then '只找出第0个钢筋编号数值
                    K1 = True
                ElseIf K1 = True Then
                    If ch < "0"c OrElse ch > "9"c Then Exit Do
                    B = B * 10 + Val(ch)
                End If
            Loop
            Return (A << 24) + B
        End Function
        '下面是EXEL输出
        Public Sub GetData2(ByVal L As Polyline, ByRef F As IO.StreamWriter)
            ' Writes two lines: the name line, then one line of groups that interleaves measured
            ' lengths with each item's labels, offsets and rebar entries.
            Dim n As Integer = L.NumberOfVertices
            If n < 3 Then Return
            Dim s99 As String = GetMame()
            F.WriteLine("线编号," & If(s99 = "", "几枝几轴", s99))
            ' S00 always starts with JiZong with zeros written as O, whatever GetMame returned.
            Dim S00 As String = If(s99 = "", "", "") & JiZong.Replace("0", "O")

            ' B marks whether the current Ldd value is a lead-in or gap (True) or a segment length
            ' (False). It starts from the first segment's width and toggles after each value,
            ' matching how Ldd alternates.
            Dim B As Boolean = L.GetEndWidthAt(0) = 0

            Dim Ldd As New List(Of String)
            Dim IJ As New List(Of Integer)
            Dim FL As XLine2D = Nothing
            For I As Integer = 0 To n - 2
                Dim W0 As Double = L.GetEndWidthAt(I)
                If W0 = 0 Then Continue For
                Dim SP As Point2d = L.GetPoint2dAt(I)
                Dim EP As Point2d = L.GetPoint2dAt(I + 1)
                Dim F1 As New XLine2D(SP, EP)
                F1.Width = W0
                If I = 1 Then
                    Dim r As Point2d = L.GetPoint2dAt(I - 1)
                    r = F1.GetClosestPointTo(r)
                    Dim F99 As New XLine2D(SP, r)
                    Dim W80 As Long = F99.Length
                    Ldd.Add(W80)
                End If
                If FL IsNot Nothing Then
                    Dim JYX1 As Integer = 0
                    Dim F0 As New XLine2D(SP, FL.EndPoint)
                    Dim Ldd0 As Long = F0.Length
                    Ldd.Add(Ldd0)
                    If F1.IsParallelTo(FL, 1) Then
                        Dim p5 As Point2d = FL.EndPoint
                        p5 = F1.Positive(p5)
                        JYX1 = SP.Y - p5.Y
                        If Math.Abs(JYX1) <= 10 Then JYX1 = 0
                    End If
                    IJ.Add(JYX1)
                End If
                Dim L60 As Long = F1.Length
                Ldd.Add(L60)
                If I = (n - 3) Then
                    Dim rx As Point2d = L.GetPoint2dAt(I + 2)
                    rx = F1.GetClosestPointTo(rx)
                    Dim F98 As New XLine2D(EP, rx)
                    Dim W81 As Long = F98.Length
                    Ldd.Add(W81)
                    Exit For
                End If
                FL = F1
            Next
            Dim K2 As Integer = 0 'G
            Dim K3 As Integer = 0 'Y
            Dim K4 As Integer = 0 'X
            Dim KS2 As String = ""
            Dim KS3 As String = ""
            Dim KS1 As String = ""
            For IX As Integer = 0 To Ldd.Count - 1
                KS2 = "("c & Ldd(IX).ToString() & If((IX = 0) AndAlso Not B, ")"""">""(", "") & ")"""">""("
                ' Gap values carry the TR label of the preceding wide segment, which is saved in
                ' KS3.
                If B Then
                    KS2 &= KS3 : K2 += 1
                Else
                    ' Segment lengths consume the next item K3: its TL label joins S00, and its TR
                    ' label is kept in KS3 for the gap that follows.
                    KS1 = Symbol(LZuS(K3)) : KS3 = Symbol(RZuS(K3))
                    If (IX > 0) And KS1 <> "" Then S00 &= ",(" & KS1
                    Dim KA As String = Symbol(CZuS(K3))
                    Dim k5 As String = Symbol(Byan(K3)).WLM("Split", ",")
                    If KA <> "" Then KS2 &= ",(" & KA & ")"""">""("
                    If k5 <> "" Then KS2 &= k5 & ")"""">""("
                    If CBaS(K3) <> "" Then KS2 &= CBaS(K3) & ")"""">""("
                    ' Offset IJ(K3-1) belongs to the gap before item K3; K4 keeps its previous
                    ' value when no such entry exists.
                    If K3 > 0 AndAlso (K3 - 1) < IJ.Count Then K4 = IJ(K3 - 1)
                    If K4 <> 0 Then KS2 &= ",(" & K4 & ")"""">""("
                    ' Rebar entries with no length or a length of 0 or less are skipped. Each
                    ' remaining entry is written as label>length>position, with the label omitted
                    ' when absent and the position omitted when not positive; for example,
                    ' "300,400,A" becomes ,A>400>300.
                    Dim k9 As String() = Split(Symbol(FujaS(K3)), "|")
                    For I4 As Integer = 0 To k9.Length - 1
                        Dim KA0 As String() = Split(k9(I4), ",") : If KA0.Length < 2 Then Continue For
                        Dim kL As Integer = CInt(Val(KA0(1))) : If kL <= 0 Then Continue For
                        Dim kP As Integer = CInt(Val(KA0(0)))
                        Dim K6 As String = If(KA0.Length > 2, KA0(2) & ">", "")
                        KS2 &= "," & K6 & kL & If(kP > 0, ">" & kP, "") & ")"""">""("
                    Next
                    K3 += 1
                End If
                ' The toggle keeps the next value's branch in step with the gap/length alternation
                ' of Ldd.
                B = Not B
                S00 &= ",(" & KS2
            Next
            F.WriteLine(S00)
        End Sub

    End Structure

End Class
