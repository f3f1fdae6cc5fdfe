' Sorts a drawing selection into shared lists of lines and texts by layer and type. It then pairs
' parallel edge lines into centerlines, merges nearly collinear centerlines, and groups the label
' texts stacked along leader lines into Jzhu records. The command 选择平面图 runs the steps in a fixed
' order inside one transaction: FenXuan fills the lists, FindLang consumes BianLineS to build
' ZongLineS, ZhongLine rewrites ZongLineS, and FindJzhu removes texts from TextList to fill
' JzhuList. The merged centerlines are then drawn into model space. All state lives in shared
' fields, so each step relies on the lists left by the one before it.
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.ApplicationServices.Application


Public Class 整体识别


    ''' <summary>
    ''' Holds Object rather than XLine2D because FenXuan stores both XLine2D copies of lines and
    ''' whole Polyline entities here, as it does in DiaoLineS.
    ''' </summary>
    Public Shared QianLineS As New List(Of Object)
    Public Shared DiaoLineS As New List(Of Object)
    Public Shared BianLineS As New List(Of XLine2D)
    ''' <summary>
    ''' Centerlines built by FindLang and merged by ZhongLine; each Width is half the spacing of the
    ''' edge pair it came from.
    ''' </summary>
    Public Shared ZongLineS As New List(Of XLine2D)
    Public Shared YingLineS As New List(Of XLine2D)
    ''' <summary>
    ''' FindJzhu removes each text it uses, so a later leader line cannot claim the same text.
    ''' </summary>
    Public Shared TextList As New List(Of DBText)

    Public Shared JzhuList As New List(Of Jzhu)
    Public Sub New()

    End Sub

    '⭐处理函数
    <CommandMethod("LangToolXuanZhePinMian")>
    Public Shared Sub 选择平面图()
        ' ZongLineS is not reset here because FindLang replaces it at its own start.
        QianLineS = New List(Of Object)
        DiaoLineS = New List(Of Object)
        TextList = New List(Of DBText)
        BianLineS = New List(Of XLine2D)
        YingLineS = New List(Of XLine2D)
        JzhuList = New List(Of Jzhu)
        Dim Result As SelectionSet = LangFormSetUp.SelectionAll()
        ' A cancelled or empty selection returns before any transaction is opened.
        If Result Is Nothing Then : Exit Sub : End If

        Using Trans As Transaction = CAD_Transaction()
            ' The order matters: FindLang needs BianLineS from FenXuan, and ZhongLine needs
            ' ZongLineS from FindLang.
            FenXuan(Trans, Result)
            FindLang()
            ZhongLine()
            FindJzhu()

            Dim bt As BlockTable = Trans.GetObject(CAD_Database.BlockTableId, OpenMode.ForRead)
            Dim btr As BlockTableRecord = Trans.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim pl1 As Line

            ' Only the centerline geometry is drawn; the Width values are not used for the new
            ' Line entities.
            For Each Item As XLine2D In ZongLineS
                pl1 = New Line(New Point3d(Item.X1, Item.Y1, 0), New Point3d(Item.X2, Item.Y2, 0))
                pl1.SetDatabaseDefaults()
                btr.AppendEntity(pl1)
                Trans.AddNewlyCreatedDBObject(pl1, True)
            Next

            ' Committing also keeps the red colour FindJzhu gives to label texts, which FenXuan
            ' opened for write in this same transaction.
            Trans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Each entity is opened for write so later steps can recolour texts. A Line is tested against
    ''' the layer sets in the order A, D, F, B, so a layer listed in several sets goes to the first
    ''' match, and lines on other layers are dropped.
    ''' </summary>
    Private Shared Sub FenXuan(ByVal acTrans As Transaction, ByVal SelObj As SelectionSet)
        Dim acEnt As Entity
        For Each acSSObj As SelectedObject In SelObj
            If IsDBNull(acSSObj) Then
                Continue For
            Else
                acEnt = acTrans.GetObject(acSSObj.ObjectId, OpenMode.ForWrite)
                If TypeOf acEnt Is DBText Then
                    TextList.Add(acEnt)
                ElseIf TypeOf acEnt Is Line Then
                    Dim Ln As Line = acEnt
                    Dim pl As XLine2D = New XLine2D(Ln.StartPoint, Ln.EndPoint)

                    If LangFormSetUp.LayerA.Contains(acEnt.Layer) Then
                        QianLineS.Add(pl)
                    ElseIf LangFormSetUp.LayerD.Contains(acEnt.Layer) Then
                        YingLineS.Add(pl)
                    ElseIf LangFormSetUp.LayerF.Contains(acEnt.Layer) Then
                        DiaoLineS.Add(pl)
                    Else
                        If LangFormSetUp.LayerB.Contains(acEnt.Layer) Then
                            BianLineS.Add(pl)
                        End If
                    End If

                ElseIf TypeOf acEnt Is Polyline Then
                    ' Polylines are stored whole, and only from sets A or F; one on a layer also
                    ' listed in B or D is skipped first.
                    Dim pl As Polyline = acEnt
                    If LangFormSetUp.LayerB.Contains(acEnt.Layer) Then
                        Continue For
                    End If
                    If LangFormSetUp.LayerD.Contains(acEnt.Layer) Then
                        Continue For
                    End If
                    If LangFormSetUp.LayerA.Contains(acEnt.Layer) Then
                        QianLineS.Add(pl)
                    ElseIf LangFormSetUp.LayerF.Contains(acEnt.Layer) Then
                        DiaoLineS.Add(pl)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Takes the first remaining edge line and tries parallel edge lines whose distance to its
    ''' start point is over 50 and under 1000, nearest first. The first overlapping candidate gives
    ''' one centerline and is removed, so each edge line joins at most one pair. The taken line is
    ''' dropped whether it paired or not. Example: walls along y=0 and y=240, both from x=0 to 3000,
    ''' give a centerline along y=120 with Width 120.
    ''' </summary>
    Public Shared Sub FindLang()
        ZongLineS = New List(Of XLine2D)

        If BianLineS.Count = 0 Then : Exit Sub : End If
        Do
            Dim LangUL As XLine2D = BianLineS(0) : BianLineS.RemoveAt(0)
            ' A last line has no partner; Continue Do goes to the loop test, which ends the loop
            ' because the list is now empty.
            If BianLineS.Count = 0 Then : Continue Do : End If
            Dim BianLine2L = BianLineS
            Dim kbs = BianLine2L.Where(Function(fruit) fruit.IsParallelTo(LangUL, 0.1)).ToList
            If kbs.Count = 0 Then : Continue Do : End If

            Dim P2 = LangUL.StartPoint
            Dim kk = kbs.Where(Function(fruit) fruit.GetDistanceTo(P2) < 1000).ToList
            If kk.Count = 0 Then : Continue Do : End If
            Dim ik = kk.Where(Function(fruit) fruit.GetDistanceTo(P2) > 50).ToList
            If ik.Count = 0 Then : Continue Do : End If

            ik = ik.OrderBy(Function(fruit) fruit.GetDistanceTo(P2)).ToList

            For Each x As XLine2D In ik
                Dim Ct = 0

                Dim LangP3 As Point2d = LangUL.GetClosestPointTo(x.StartPoint)
                Dim LangP4 As Point2d = LangUL.GetClosestPointTo(x.EndPoint)

                Dim P3 = x.GetClosestPointTo(LangUL.StartPoint)
                Dim P4 = x.GetClosestPointTo(LangUL.EndPoint)

                ' Counts how many of the four cross projections IsOn accepts on the other segment;
                ' two or more is taken to mean the pair shares length along its direction.
                If LangUL.IsOn(LangP3, 0.0) Then : Ct += 1 : End If
                If LangUL.IsOn(LangP4, 0.0) Then : Ct += 1 : End If
                If x.IsOn(P3, 0.0) Then : Ct += 1 : End If
                If x.IsOn(P4, 0.0) Then : Ct += 1 : End If

                If Ct > 1 Then
                    ' zz runs along LangUL's line and spans both LangUL and the projections of x's
                    ' ends.
                    Dim zz As XLine2D = GetLine(LangUL.Angle, LangUL.StartPoint, LangUL.EndPoint, LangP3, LangP4)
                    Dim nP3 = x.GetClosestPointTo(zz.StartPoint)
                    Dim nP4 = x.GetClosestPointTo(zz.EndPoint)
                    ' Each centerline end is halfway between an end of zz and its foot on x.
                    nP3 = New XLine2D(nP3, zz.StartPoint).Middle
                    nP4 = New XLine2D(nP4, zz.EndPoint).Middle
                    Dim Line1 As XLine2D = New XLine2D(nP3, nP4)
                    ' Because nP3 is a midpoint, this distance is half the gap between the two
                    ' edge lines.
                    Line1.Width = zz.GetDistanceTo(nP3)
                    ZongLineS.Add(Line1)
                    BianLineS.Remove(x)
                    Exit For
                End If
            Next
        Loop While BianLineS.Count > 0
    End Sub

    ''' <summary>
    ''' Returns a segment on the line through P1 at angle A that covers the projections of P1 to P4.
    ''' Points are rotated into the frame used by Rotation with the negated sine, where the line's
    ''' direction is X, and are then clamped to P1's Y and rotated back. Example: A=0, P1=(0,0),
    ''' P2=(100,0), P3=(-20,5), P4=(80,5) gives (-20,0) to (100,0).
    ''' </summary>
    Private Shared Function GetLine(ByVal A As Double, ByVal P1 As Point2d, ByVal P2 As Point2d, ByVal P3 As Point2d, ByVal P4 As Point2d) As XLine2D
        Dim SA As Double = Math.Sin(A)
        Dim CA As Double = Math.Cos(A)

        P2 = Rotation(P2, P1, -SA, CA)
        P3 = Rotation(P3, P1, -SA, CA)
        P4 = Rotation(P4, P1, -SA, CA)

        Dim Xmin As Double = {P1.X, P2.X, P3.X, P4.X}.Min
        Dim Xmax As Double = {P1.X, P2.X, P3.X, P4.X}.Max

        P3 = New Point2d(Xmin, P1.Y)
        P4 = New Point2d(Xmax, P1.Y)

        P3 = Rotation(P3, P1, SA, CA)
        P4 = Rotation(P4, P1, SA, CA)

        Return New XLine2D(P3, P4)
    End Function

    ''' <summary>
    ''' Merges centerlines that are parallel and within 10 of one another's start point into longer
    ''' segments, and leaves other lines unchanged. Gaps shorter than 50 along the line are bridged.
    ''' The result replaces ZongLineS, so lines absorbed into a merge are no longer present.
    ''' </summary>
    Private Shared Sub ZhongLine()
        Dim ResList As List(Of XLine2D) = New List(Of XLine2D)
        If ZongLineS.Count = 0 Then : Exit Sub : End If
        Do
            Dim UL As XLine2D = ZongLineS(0) : ZongLineS.RemoveAt(0)
            If ZongLineS.Count = 0 Then
                ResList.Add(UL)
                Continue Do
            End If
            Dim Tol As Tolerance = New Tolerance(0.1, 0.1)
            Dim Lines As List(Of XLine2D) = ZongLineS.Where(Function(fruit) fruit.IsParallelTo(UL, 0.1)).ToList
            If Lines.Count = 0 Then
                ResList.Add(UL)
                Continue Do
            End If

            Dim P2D As Point2d = UL.StartPoint
            ' The small limit of 10 keeps only nearly collinear lines, not parallel lines further
            ' across.
            Dim Lines2 As List(Of XLine2D) = Lines.Where(Function(fruit) fruit.GetDistanceTo(P2D) < 10).ToList
            If Lines2.Count = 0 Then
                ResList.Add(UL)
                Continue Do
            End If

            Dim A As Double
            A = UL.Angle
            Dim S As Double = Math.Sin(A)
            Dim C As Double = Math.Cos(A)

            ' In UL's rotated frame each segment is stored with X1 not greater than X2, which the
            ' sorted sweep below relies on.
            Dim UL_EndP = Rotation(UL.EndPoint, P2D, -S, C)

            Dim kst As List(Of XLine2D) = New List(Of XLine2D)
            If P2D.X > UL_EndP.X Then
                kst.Add(New XLine2D(UL_EndP, P2D))
            Else
                kst.Add(New XLine2D(P2D, UL_EndP))
            End If

            For Each Line1 As XLine2D In Lines2
                Dim nL_SP = Rotation(Line1.StartPoint, P2D, -S, C)
                Dim nL_EP = Rotation(Line1.EndPoint, P2D, -S, C)
                If nL_SP.X > nL_EP.X Then
                    kst.Add(New XLine2D(nL_EP, nL_SP))
                Else
                    kst.Add(New XLine2D(nL_SP, nL_EP))
                End If
                ZongLineS.Remove(Line1)
            Next

            '合并线段
            kst = kst.OrderBy(Function(fruit) fruit.X1).ToList
            ' Sweep over segments sorted by X1: a segment starting before the current end plus 50
            ' extends it. Example: [0,100], [120,300] and [400,500] become [0,300] and [400,500],
            ' because 120 < 150 but 400 is not below 350.
            Do While kst.Count > 0
                Dim KKL As XLine2D = kst(0) : kst.RemoveAt(0)
                If kst.Count > 0 Then
                    For i1 As Integer = 0 To kst.Count - 1
                        ' Since the list is sorted by X1, the first segment that does not reach
                        ' ends the scan.
                        If kst(i1).X1 < KKL.X2 + 50 Then
                            KKL.X2 = Math.Max(KKL.X2, kst(i1).X2)
                            kst(i1) = Nothing
                        Else
                            Exit For
                        End If
                    Next
                    kst.RemoveAll(Function(fruit) fruit Is Nothing)
                End If

                Dim RL As XLine2D
                ' Rotating back gives drawing coordinates; every merged piece takes UL's Width, so
                ' the widths of the absorbed lines are not kept.
                RL = New XLine2D(Rotation(KKL.StartPoint, P2D, S, C), Rotation(KKL.EndPoint, P2D, S, C))
                RL.Width = UL.Width
                ResList.Add(RL)
            Loop
        Loop While ZongLineS.Count > 0
        ZongLineS = ResList

    End Sub


    ''' <summary>
    ''' For each leader line, picks the texts within 5000 in X of its start and within 200 of the
    ''' line whose foot lies on it within 50, keeping only those whose reading direction is
    ''' perpendicular to it. Their strings are joined top row first into one Jzhu, and the leader is
    ''' turned so its StartPoint is the end away from the text.
    ''' </summary>
    Private Shared Sub FindJzhu()

        For Each YL In YingLineS
            Dim A, CA, SA As Double
            Dim zdTexts = TextList.Where(Function(fruit) Math.Abs(YL.StartPoint.X - fruit.Position.X) < 5000).ToList
            If zdTexts.Count = 0 Then : Continue For : End If

            Dim P2D As Point2d = YL.StartPoint
            Dim txts15 = zdTexts.Where(Function(fruit) YL.GetDistanceTo(fruit.Position) < 200).ToList

            If txts15.Count = 0 Then : Continue For : End If
            ' The foot of the text position on the leader must lie on it within 50, so texts
            ' beside its extension are excluded.
            Dim perpend As Func(Of DBText, Boolean) = Function(TD As DBText) As Boolean
                                                          Dim Tpt As Point2d, Ptt As Point2d
                                                          Tpt = New Point2d(TD.Position.X, TD.Position.Y)
                                                          Ptt = YL.GetClosestPointTo(Tpt)
                                                          Return YL.IsOn(Ptt, 50)
                                                      End Function

            Dim txts As List(Of DBText) = txts15.Where(perpend).ToList
            If txts.Count = 0 Then : Continue For : End If

            ' Builds a 100-unit probe along the text's rotation; the text counts only when that
            ' probe is perpendicular to the leader within 0.1.
            Dim px As Func(Of DBText, Boolean) = Function(TD As DBText) As Boolean
                                                     Dim Tpt As Point2d, Ptt As Point2d, A1 As Double
                                                     Tpt = New Point2d(TD.Position.X, TD.Position.Y)
                                                     A1 = TD.Rotation
                                                     Ptt = New Point2d(Tpt.X + 100 * Math.Cos(A1), Tpt.Y + 100 * Math.Sin(A1))
                                                     Return YL.IsPerpendicularTo(New XLine2D(Tpt, Ptt), 0.1)
                                                 End Function
            Dim txt2 As List(Of DBText) = txts.Where(px).ToList
            If txt2.Count = 0 Then : Continue For : End If

            ' Texts are measured in the frame of the first chosen text, so each PS.Y is a text's
            ' offset across its reading direction.
            A = txt2(0).Rotation
            Dim SP As New Point2d(txt2(0).Position.X, txt2(0).Position.Y)
            CA = Math.Cos(A)
            SA = Math.Sin(A)

            Dim RL As List(Of Object) = New List(Of Object)

            For i1 = 0 To txt2.Count - 1
                Dim Pz As New Point2d(txt2(i1).Position.X, txt2(i1).Position.Y)
                Dim PS As Point2d = Rotation(Pz, SP, -SA, CA)
                RL.Add(New Object() {PS.Y, Symbol(txt2(i1).TextString)})
                ' Marked red and removed from TextList so another leader does not reuse it.
                txt2(i1).ColorIndex = 1
                TextList.Remove(txt2(i1))
            Next

            RL = RL.OrderBy(Function(fruit) fruit(0)).ToList

            ' Adds half a text height to the largest offset, giving a point near the top of the
            ' highest text row.
            Dim H = txt2(0).Height / 2
            Dim tps As Point2d = Rotation(YL.StartPoint, SP, -SA, CA)
            Dim tpe As Point2d = Rotation(YL.EndPoint, SP, -SA, CA)

            H = H + RL(RL.Count - 1)(0)

            ' If the leader's start is nearer the text top, the ends are swapped so StartPoint is
            ' always the far end.
            If Math.Abs(H - tps.Y) < Math.Abs(H - tpe.Y) Then
                YL = New XLine2D(YL.EndPoint, YL.StartPoint)
            End If

            Dim txt3 As String = ""
            ' Prepending while walking up the rows puts the highest row first; each string is
            ' followed by what 空格() returns.
            For Each x In RL
                txt3 = CStr(CStr(x(1)) & 空格() & txt3)
            Next
            JzhuList.Add(New Jzhu(YL, txt3))
        Next

        ' Sorts the records by Ty.
        JzhuList = JzhuList.OrderBy(Function(fruit) fruit.Ty).ToList

    End Sub
    ''' <summary>
    ''' Returns the centerline perpendicular to the Jzhu's leader that lies within 600 of the
    ''' leader's StartPoint and passes its foot test within 1, choosing the nearest one. Returns
    ''' Nothing as soon as any filter leaves no lines; on equal distances the first in ZongLineS
    ''' wins.
    ''' </summary>
    Private Shared Function FindJzLine(ByVal JZ As Jzhu) As XLine2D
        Dim PJZ As Func(Of XLine2D, Boolean) = Function(fruit) JZ.Line.IsPerpendicularTo(fruit, 0.1)
        Dim Line05 As List(Of XLine2D) = ZongLineS.Where(PJZ).ToList
        If Line05.Count = 0 Then : Return Nothing : End If
        Dim D5 As Func(Of XLine2D, Boolean) = Function(fruit) fruit.GetDistanceTo(JZ.Line.StartPoint) < 600
        Dim Line06 As List(Of XLine2D) = Line05.Where(D5).ToList
        If Line06.Count = 0 Then : Return Nothing : End If


        Dim Inline As Func(Of XLine2D, Boolean) = Function(uL As XLine2D) As Boolean
                                                      Dim PP As Point2d = uL.GetClosestPointTo(JZ.Line.StartPoint)
                                                      Return uL.IsOn(PP, 1)
                                                  End Function
        Dim LS As List(Of XLine2D) = Line06.Where(Inline).ToList
        If LS.Count = 0 Then : Return Nothing : End If

        Dim dis = LS.Min(Function(u) u.GetDistanceTo(JZ.Line.StartPoint))
        Dim LS1 As List(Of XLine2D) = LS.Where(Function(fruit) fruit.GetDistanceTo(JZ.Line.StartPoint) = dis).ToList
        If LS1.Count = 0 Then : Return Nothing : End If
        Return LS1(0)
    End Function

    ''' <summary>
    ''' Empties JzhuList front to back, looking up each entry's centerline with FindJzLine.
    ''' </summary>
    Private Shared Sub FindLka()
        Do While JzhuList.Count > 0
            Dim JZ As Jzhu = JzhuList(0) : JzhuList.RemoveAt(0)

            Dim LL As XLine2D
            LL = FindJzLine(JZ)
            If LL Is Nothing Then
                Continue Do
            End If
        Loop
    End Sub

    Public Class KuaS
        Public Ag As Double
        Public Pt As Point2d
        Public JzS As New List(Of Jzhu)
        Public LineS As New List(Of XLine2D)
        Public Sub New(ByVal L As XLine2D)

        End Sub
    End Class

    ''' <summary>
    ''' Record for one labelled group, filled from the joined label text; Name, SL, Ty and Size are
    ''' set here.
    ''' </summary>
    Public Class Jzhu
        Public Name As String = ""
        Public SizeW As Integer = 0
        Public SizeH As Integer = 0
        Public Ty As Integer = 0
        Public SL As Integer = 1
        Public Size As String = ""
        Public Gujin As String = ""
        Public Tjin As String = ""
        Public Bjin As String = ""
        Public Yjin As String = ""
        Public Line As XLine2D

        Public Sub New(ByVal L As XLine2D, ByVal txt As String)
            Line = L
            ' Finds a token followed by spaces and digits. Example: "KZ1 2 500x500" gives Name
            ' "KZ1" and SL 2, and Size keeps the rest, "500x500".
            Dim Pattern As String = "(\S+)\s+(\d+)\s*"
            If Regex.IsMatch(txt, Pattern) Then
                Dim K As Match = Regex.Match(txt, Pattern)
                Dim Rgx As Regex = New Regex(Pattern)
                txt = Rgx.Replace(txt, "", 1)
                Name = K.Groups("1").Value
                Dim ss As Integer = Val(K.Groups("2").Value)
                ' A count of 0 keeps the default SL of 1.
                If ss > 0 Then SL = ss
                ' Ty sets the order used when FindJzhu sorts JzhuList; text that does not match
                ' the pattern keeps Ty 0, like the first group.
                If InStr(Name, "偏心") > 0 Then
                    Ty = 0
                ElseIf InStr(Name, "帽") > 0 Then
                    Ty = 1
                ElseIf InStr(Name, "错") > 0 Or InStr(Name, "擦") > 0 Then
                    Ty = 2
                Else
                    Ty = 3
                End If
            End If

            ' Without a match Name stays empty and the whole text becomes Size.
            Size = txt
        End Sub
    End Class


    ''' <summary>
    ''' Wraps a DBText with its folded angle in degrees, its text after Symbol, its data type, and
    ''' the centre of its extents.
    ''' </summary>
    Public Class CText
        Public DBText As DBText
        Public X As Double
        Public Y As Double
        Public Text As String
        Public A As Integer = 0
        Public isData As Boolean = True
        Public DataType As Integer = 0
        Public Sub New(ByVal DT As DBText)
            ' Folds the rotation into about -90 to under 180 degrees. Example: 200 becomes 20 and
            ' 270 becomes -90.
            A = Math.Abs(DT.Rotation * 180 / Math.PI)
            If A >= 270 Then : A -= 360 : End If
            If A >= 180 Then : A -= 180 : End If
            Text = Symbol(DT.TextString)
            DataType = Expression.GetDataType(Text)
            ' When the text is not data, DBText, X and Y stay unset, so callers should check
            ' isData first.
            If DataType = 0 Then
                isData = False
                Exit Sub
            Else
                DBText = DT
                Dim P1, P2 As Point3d
                P1 = DT.GeometricExtents.MinPoint
                P2 = DT.GeometricExtents.MaxPoint
                ' X and Y are the centre of the text's geometric extents, not its insertion point.
                X = (P1.X + P2.X) / 2
                Y = (P1.Y + P2.Y) / 2
            End If
        End Sub
    End Class
End Class
