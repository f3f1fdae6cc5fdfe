' Commands that edit the active drawing: they turn entities into simpler types, divide the gap
' between two lines, rescale or hide selections, normalize text, dispatch tagged entities to edit
' dialogs, and export geometry as XML or as a binary clipboard record. Most commands follow one
' pattern. They prompt through CAD_Editor and return on any non-OK status, then work inside a
' transaction from CAD_Transaction, opening model space for write when they add entities. They
' commit at the end, so leaving early discards every change. Three shared fields keep the last
' values typed, so the next run offers them as defaults. The clipboard export chains a per-entity
' writer to shared base and primitive writers that append to one memory stream.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.DatabaseServices
Imports NetCadModule
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Security.SecurityElement

Partial Public Class CadTooL
    ''' <summary>
    ''' Number of equal strips the EPart command divides a gap into, kept between runs. It is only
    ''' overwritten with values of 2 or more, so the divisor in Le is never zero. Le makes EPart_fe
    ''' - 1 division points per side; the default of 2 gives one midline.
    ''' </summary>
    Private Shared EPart_fe As Integer = 2
    ''' <summary>
    ''' Last line width accepted by ELines, already clamped to 0..100, offered as the next default.
    ''' </summary>
    Private Shared ELines_LW As Integer = 40
    ''' <summary>
    ''' Last filter text used by EGOUJANTJ; an empty value makes that command count every selected
    ''' text.
    ''' </summary>
    Private Shared Goujiantongjiji_T As String = "0"

    ''' <summary>
    ''' Shows the runtime type name of each selected entity in a message box. The transaction is
    ''' never committed and objects are only opened for read, so the drawing is left unchanged.
    ''' </summary>
    <CommandMethod("EUnlock")> _
    Public Shared Sub Unlock()
        Dim Res = CAD_Editor.GetSelection()
        If Res.Status <> PromptStatus.OK Then
            Exit Sub
        End If

        Using AcTrans = CAD_Transaction

            For Each SelObj As SelectedObject In Res.Value
                If IsDBNull(SelObj) Then
                    Continue For
                End If
                Dim Eobj As Entity = AcTrans.GetObject(SelObj.ObjectId, OpenMode.ForRead)
                MsgBox(Eobj.GetType.Name)
            Next

        End Using
    End Sub

    <CommandMethod("ELayersShowAll")> _
    Public Shared Sub LayersShowAll()
        ' Goes through the COM object model of the active document instead of the managed
        ' database. Layers are indexed from 0 to Count - 1. Only the On flag is set; freezing is a
        ' separate layer property and is not touched.
        Dim Count As Integer = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument.Layers.Count
        For i = 0 To Count - 1
            Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument.Layers(i).LayerOn = True
        Next

    End Sub

    ''' <summary>
    ''' Replaces attribute definitions with plain single-line text. Visible definitions get a DBText
    ''' copy in model space. Every selected definition, visible or not, is erased afterwards, so
    ''' invisible ones disappear without a replacement.
    ''' </summary>
    <CommandMethod("ECATTDEF")> _
    Public Shared Sub CAttributeText()
        Dim sftb(0) As TypedValue
        ' Filtering on the ATTDEF entity type keeps anything else out of the selection, so the
        ' later assignment to AttributeDefinition holds for every selected object.
        sftb.SetValue(New TypedValue(DxfCode.Start, "ATTDEF"), 0)
        Dim sf As New SelectionFilter(sftb)
        Dim Res = CAD_Editor.GetSelection(sf)
        If Res.Status <> PromptStatus.OK Then
            Exit Sub
        End If
        Using AcTrans = CAD_Transaction
            Dim BlockTable As BlockTable = AcTrans.GetObject(CAD_Database.BlockTableId, OpenMode.ForRead)
            ' New texts always go to model space, whichever space the definitions were selected
            ' from.
            Dim BlockTableRecord As BlockTableRecord = AcTrans.GetObject(BlockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            Dim sysObj = Res.Value
            Dim Olttrs As New List(Of AttributeDefinition)
            For Each selObj As SelectedObject In sysObj
                If IsDBNull(selObj) Then
                    Continue For
                End If
                Dim kcAttbtextdefinition As AttributeDefinition = AcTrans.GetObject(selObj.ObjectId, OpenMode.ForWrite)
                If kcAttbtextdefinition.Visible Then
                    Dim kcDBText_data_tex As New DBText
                    ' If any property copy throws, the copies after it are skipped silently, but
                    ' the text is still appended with whatever was set before the failure.
                    Try


                        kcDBText_data_tex.Position = kcAttbtextdefinition.Position
                        kcDBText_data_tex.Height = kcAttbtextdefinition.Height
                        ' TextString of a definition is its default value, so the copy shows that
                        ' value and not the tag (ESetTextGuoBiao uses the tag instead).
                        kcDBText_data_tex.TextString = kcAttbtextdefinition.TextString
                        kcDBText_data_tex.Rotation = kcAttbtextdefinition.Rotation
                        kcDBText_data_tex.Layer = kcAttbtextdefinition.Layer
                        kcDBText_data_tex.Color = kcAttbtextdefinition.Color
                        kcDBText_data_tex.HorizontalMode = kcAttbtextdefinition.HorizontalMode
                        kcDBText_data_tex.VerticalMode = kcAttbtextdefinition.VerticalMode
                        kcDBText_data_tex.AlignmentPoint = kcAttbtextdefinition.AlignmentPoint
                    Catch
                    End Try
                    BlockTableRecord.AppendEntity(kcDBText_data_tex)
                    AcTrans.AddNewlyCreatedDBObject(kcDBText_data_tex, True)
                End If
                ' Definitions are collected and erased only after all conversions are done.
                Olttrs.Add(kcAttbtextdefinition)
            Next
            For i = 0 To Olttrs.Count - 1
                Olttrs(i).Erase(True)
            Next
            AcTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Diagnostic command. It shows each selected object's type name and, when the object has an
    ''' extension dictionary, the key and type of every entry two levels down.
    ''' </summary>
    <CommandMethod("ESele")> _
    Public Shared Sub GetSelection()
        Dim Res = CAD_Editor.GetSelection()
        If Res.Status <> PromptStatus.OK Then
            Exit Sub
        End If

        Using AcTrans = CAD_Transaction
            Dim BlockTable As BlockTable = AcTrans.GetObject(CAD_Database.BlockTableId, OpenMode.ForRead)
            Dim BlockTableRecord As BlockTableRecord = AcTrans.GetObject(BlockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            For Each SelObj As SelectedObject In Res.Value
                If IsDBNull(SelObj) Then
                    Continue For
                End If

                Dim Eobj As DBObject = AcTrans.GetObject(SelObj.ObjectId, OpenMode.ForRead)
                MsgBox(Eobj.GetType.Name)
                If Eobj.ExtensionDictionary.IsNull Then
                    Continue For
                End If

                Dim ExD As DBObject = AcTrans.GetObject(Eobj.ExtensionDictionary, OpenMode.ForRead)

                ' The extension dictionary is used as a DBDictionary. Each of its entries must
                ' itself be a dictionary for the next assignment to succeed.
                Dim Dict As DBDictionary = ExD
                For Each DE1 As DBDictionaryEntry In Dict
                    Dim Dict2 As DBDictionary = AcTrans.GetObject(DE1.Value, OpenMode.ForRead)
                    For Each DE2 As DBDictionaryEntry In Dict2
                        Dim ob As DBObject = AcTrans.GetObject(DE2.Value, OpenMode.ForRead)
                        MsgBox(DE2.Key + "   " + ob.GetType.Name)
                    Next
                Next

            Next
            AcTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Replaces nearly flat arcs with a straight line between the arc's endpoints, copying color,
    ''' layer and linetype, and erases each replaced arc.
    ''' </summary>
    <CommandMethod("ECARC")> _
    Public Shared Sub ArcToLine()
        Dim sftb2(0) As TypedValue
        sftb2.SetValue(New TypedValue(DxfCode.Start, "ARC"), 0)
        Dim sf As New SelectionFilter(sftb2)

        Dim Res = CAD_Editor.GetSelection(sf)
        If Res.Status <> PromptStatus.OK Then
            Exit Sub
        End If

        Using AcTrans = CAD_Transaction
            Dim BlockTable As BlockTable = AcTrans.GetObject(CAD_Database.BlockTableId, OpenMode.ForRead)
            Dim BlockTableRecord As BlockTableRecord = AcTrans.GetObject(BlockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

            For Each SelObj As SelectedObject In Res.Value
                If IsDBNull(SelObj) Then
                    Continue For
                End If

                Dim ArcObj As Arc = AcTrans.GetObject(SelObj.ObjectId, OpenMode.ForRead)
                Dim sp = ArcObj.StartPoint
                Dim ep = ArcObj.EndPoint
                Dim ARCL As New X_LineD(sp, ep)
                Dim Center = ArcObj.Center
                Dim Radiu = ArcObj.Radius
                Dim 中点线 As New X_LineD(Center, ARCL.Middle)

                ' Radius minus the center-to-chord-midpoint distance is the arc's height above its
                ' chord, when Middle is the chord midpoint. Example: radius 1000, chord 600 gives
                ' sqrt(1000² − 300²) ≈ 953.9, a height of 46.1 < 70, so the arc is replaced. A
                ' chord of 800 gives about 83.5, so that arc is kept.
                If Radiu - 中点线.Length < 70 Then
                    Dim NewLine As New Line(sp, ep)
                    ' Database defaults are applied first, so the properties copied after them
                    ' win.
                    NewLine.SetDatabaseDefaults()
                    NewLine.Color = ArcObj.Color
                    NewLine.Layer = ArcObj.Layer
                    NewLine.Linetype = ArcObj.Linetype
                    BlockTableRecord.AppendEntity(NewLine)
                    AcTrans.AddNewlyCreatedDBObject(NewLine, True)

                    ' The arc was opened for read; it must be upgraded to write before Erase.
                    ArcObj.UpgradeOpen()
                    ArcObj.Erase(True)

                End If
            Next
            AcTrans.Commit()
        End Using

    End Sub

    ''' <summary>
    ''' Repeatedly asks for two lines. Each pair gets EPart_fe − 1 cross lines on layer 212为节点线 that
    ''' split the gap between them into EPart_fe equal strips. The loop runs until a pick is
    ''' cancelled or the same line is picked twice.
    ''' </summary>
    <CommandMethod("EPart")> _
    Public Shared Sub GetSelection2()
        ' Le walks along segment L, which is vertical in the rotated frame, from its first end
        ' toward its second in steps of Le1 / EPart_fe. It maps each point back through Rotation
        ' with the frame's base point and sine/cosine. Example: length 300 and EPart_fe 3 give
        ' steps of 100, so two points lie 100 and 200 from the first end. All points keep X =
        ' L.X1, so this depends on L being vertical.
        Dim Le = Function(L As X_LineD, Le1 As Double, PA As Double(), KC As Double, KS As Double)
                     Dim Le2 = Le1 / EPart_fe
                     Dim PAlist As New List(Of Double())
                     Dim flpoint As Integer
                     Dim L1Y = L.Y1
                     flpoint = 1
                     ' flpoint is −1 when the segment runs upward, so subtracting Le2 * flpoint
                     ' moves up; otherwise the points move down.
                     If L.Y1 < L.Y2 Then
                         flpoint = -1
                     End If
                     For i = 0 To EPart_fe - 2
                         L1Y -= Le2 * flpoint
                         PAlist.Add(Rotation(New Double() {L.X1, L1Y}, PA, KS, KC))
                     Next
                     Return PAlist
                 End Function

        ' gi handles one pair of lines. It returns False to end the command (cancelled pick or the
        ' same line twice) and True to go on to the next pair, even when the pair was skipped for
        ' being too close.
        Dim gi = Function()
                     Const M2 = "请选择第一根线"
                     Dim res = GetEntity(M2, New Type() {GetType(Line)})
                     If res Is Nothing Then
                         Return False
                     End If
                     Const M3 = "请选择第二根线"
                     Dim res2 = GetEntity(M3, New Type() {GetType(Line)})
                     If res2 Is Nothing Then
                         Return False
                     End If
                     Using AcTrans = CAD_Transaction
                         Dim A1 As Line = AcTrans.GetObject(res.ObjectId, OpenMode.ForRead)
                         Dim A2 As Line = AcTrans.GetObject(res2.ObjectId, OpenMode.ForRead)
                         If A2.Equals(A1) Then
                             Return False
                         End If

                         Dim L1 As New X_LineD(A1)
                         Dim L2 As New X_LineD(A2)

                         ' The first line's start point and angle define the frame. Both lines
                         ' pass through Clockwise with them, and the steps below treat the first
                         ' line as horizontal in that frame.
                         Dim La As Double = L1.Angle
                         Dim KC = Math.Cos(La)
                         Dim KS = Math.Sin(La)
                         Dim PA() As Double = L1.SPoint

                         L1 = L1.Clockwise(PA, KS, KC)
                         L2 = L2.Clockwise(PA, KS, KC)

                         ' A second line whose span along the first line's direction is under 100
                         ' gets no division lines, but the loop continues.
                         If Math.Abs(L2.X1 - L2.X2) < 100 Then
                             Return True
                         End If

                         ' The first line is stretched to the combined X range of both lines. The
                         ' second is cut at the same two X values by intersecting it with vertical
                         ' construction lines. The 0..10 Y values only set their direction. Both
                         ' lines then cover the same span.
                         Dim minx = {L1.X1, L1.X2, L2.X1, L2.X2}.Min
                         Dim maxx = {L1.X1, L1.X2, L2.X1, L2.X2}.Max

                         L1.X1 = minx
                         L1.X2 = maxx

                         Dim L11 As New X_LineD(minx, 0, minx, 10)
                         Dim L22 As New X_LineD(maxx, 0, maxx, 10)
                         Dim L111() As Double = L2.IntersectPt(L11)
                         Dim L222() As Double = L2.IntersectPt(L22)


                         L2 = New X_LineD(L111, L222)

                         ' a1t and a2t join the matching ends of the two lines, giving the two
                         ' sides across the gap that Le subdivides.
                         Dim a1t As New X_LineD(L1.SPoint, L2.SPoint)
                         Dim a2t As New X_LineD(L1.EPoint, L2.EPoint)

                         Dim AL1 = a1t.Length
                         Dim AL2 = a2t.Length
                         ' When both sides of the gap are shorter than 100, nothing is drawn for
                         ' this pair.
                         If AL1 < 100 And AL2 < 100 Then
                             Return True
                         End If

                         Dim La1 = Le.Invoke(a1t, AL1, PA, KC, KS)
                         Dim La2 = Le.Invoke(a2t, AL2, PA, KC, KS)
                         Dim BlockTable As BlockTable = AcTrans.GetObject(CAD_Database.BlockTableId, OpenMode.ForRead)
                         Dim BlockTableRecord As BlockTableRecord = AcTrans.GetObject(BlockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite)

                         ' Both point lists hold EPart_fe − 1 entries, so point i on one side is
                         ' joined to point i on the other.
                         For i = 0 To La1.Count - 1
                             Dim P1 = New Point3d(La1(i)(0), La1(i)(1), 0)
                             Dim P2 = New Point3d(La2(i)(0), La2(i)(1), 0)
                             Dim Line1 As New Line(P1, P2)
                             Line1.SetDatabaseDefaults()
                             Line1.Layer = "212为节点线"
                             BlockTableRecord.AppendEntity(Line1)
                             AcTrans.AddNewlyCreatedDBObject(Line1, True)
                         Next
                         AcTrans.Commit()
                         Return True
                     End Using
                 End Function

        AddLayer("PUB_WORD*")
        ' A value below 2 leaves the remembered count unchanged and ends the command before any
        ' line is picked.
        Dim pio As New PromptIntegerOptions("请输入构件部分")
        pio.DefaultValue = EPart_fe
        Dim piR = CAD_Editor.GetInteger(pio)
        If piR.Status = PromptStatus.OK Then
            Dim Part As Integer = piR.Value
            If Part < 2 Then
                Exit Sub
            End If
            EPart_fe = Part
            Do

            Loop While gi()
        End If
    End Sub

    ''' <summary>
    ''' Sample prompt that accepts a positive integer, one of three keywords, or an empty reply.
    ''' </summary>
    <CommandMethod("GetIntegerOrKeywordFromUser")> _
    Public Sub GetIntegerOrKeywordFromUser()

        Dim Doc As Document = Core.Application.DocumentManager.MdiActiveDocument

        Dim opts As New PromptIntegerOptions("")
        opts.Message = vbCr & vbLf & "请输入一个数字: "
        opts.AllowZero = False
        opts.AllowNegative = False
        opts.Keywords.Add("Apple")
        opts.Keywords.Add("Orange")
        opts.Keywords.Add("Pear")
        opts.Keywords.Default = "Pear"
        opts.AllowNone = True


        Dim res As PromptIntegerResult

        res = Doc.Editor.GetInteger(opts)


        ' Only the Keyword status shows the keyword. Every other status, including a cancel, falls
        ' through and reports Value.
        If res.Status = PromptStatus.Keyword Then
            Core.Application.ShowAlertDialog("选择了关键字 " & res.StringResult)
        Else
            Core.Application.ShowAlertDialog("选择了数字 " & res.Value.ToString())
        End If
    End Sub

    ''' <summary>
    ''' Sample keyword prompt. The status is not checked, so whatever StringResult holds after a
    ''' cancel or an empty reply is shown as well.
    ''' </summary>
    <CommandMethod("GetKeywordFromUser")> _
    Public Sub GetKeywordFromUser()

        Dim Doc As Document = Core.Application.DocumentManager.MdiActiveDocument

        Dim opts As New PromptKeywordOptions("")
        opts.Message = vbCr & vbLf & "VB.net Keyword sample"
        opts.Keywords.Add("Apple")
        opts.Keywords.Add("Orange")
        opts.Keywords.Add("Pear")
        opts.AllowNone = True

        Dim res As PromptResult = Doc.Editor.GetKeywords(opts)

        Core.Application.ShowAlertDialog("选择了关键字 " & res.StringResult)
    End Sub

    ''' <summary>
    ''' Scales the selected entities about a picked base point. The reply is either one of three
    ''' keywords (scale along one or both plan axes by a second factor) or a number (uniform scale
    ''' by that number).
    ''' </summary>
    <CommandMethod("ESD")> _
    Public Shared Sub Scale_Direction()
        Dim ScaleDirectionALL As New PromptStringOptions("请输入缩放比例或方向[大方/小方/水平/竖向]:")
        ScaleDirectionALL.DefaultValue = "1.5"
        Dim key = CAD_Editor.GetString(ScaleDirectionALL)

        If key.Status <> PromptStatus.OK Then
            Exit Sub
        End If
        Dim Horizontal_Vertical_SFx = 0
        ' ToUpper only affects Latin letters; the Chinese keywords are compared as typed.
        Dim PRA = key.StringResult.ToUpper
        Dim D As Double = 0
        Select Case PRA
            Case "大方"
                Horizontal_Vertical_SFx = 1
            Case "小方"
                Horizontal_Vertical_SFx = 2
            Case "水平"
                Horizontal_Vertical_SFx = 3
            Case Else
                ' A reply matching none of the keywords goes through Val, which reads its leading
                ' numeric part: "1.5" gives 1.5. A result of 0, which includes any non-numeric
                ' reply, ends the command.
                D = Val(PRA)
                If D <> 0 Then
                    Horizontal_Vertical_SFx = 4
                End If
        End Select
        If Horizontal_Vertical_SFx = 0 Then Exit Sub
        Dim pp = GetPoint("选择基点", Nothing)
        If pp Is Nothing Then Exit Sub

        ' Uniform mode scales by D from the first prompt. SF from this prompt is applied only in
        ' the keyword modes, though it is asked for and must be positive in every mode.
        Dim Nums As New PromptDoubleOptions("请输入一个数")
        Nums.DefaultValue = 1
        Dim NR = CAD_Editor.GetDouble(Nums)

        If NR.Status <> PromptStatus.OK OrElse NR.Value <= 0 Then
            Exit Sub
        End If
        Dim SF = NR.Value
        Dim SS = CAD_Editor.GetSelection
        If SS.Status <> PromptStatus.OK Then
            Exit Sub
        End If



        Dim MT As Matrix3d
        ' 大方 scales by SF along X, 小方 along Y and 水平 along X and Y, with Z unchanged; a scale
        ' number scales by that number along all three. Either way the base point stays in place.
        If Horizontal_Vertical_SFx = 4 Then
            MT = Matrix3d.Scaling(D, pp.Value)
        Else
            ' NL is a row-major 4×4 matrix with zeros everywhere except the diagonal at indices 0,
            ' 5, 10 and 15.
            Dim NL(15) As Double
            NL(0) = If(Horizontal_Vertical_SFx = 2, 1, SF)
            NL(5) = If(Horizontal_Vertical_SFx = 1, 1, SF)
            NL(10) = 1
            NL(15) = 1
            MT = New Matrix3d(NL)
            ' Prefixing a displacement of p − M·p makes the base point map to itself. Example:
            ' base (10,5) and SF 2 along X. M moves (15,5) to (30,5), and the shift of (−10,0)
            ' brings it to (20,5), so its distance from the base doubles from 5 to 10.
            MT = Matrix3d.Displacement(pp.Value - pp.Value.TransformBy(MT)) * MT
        End If
        Using Acctr = CAD_Transaction

            For Each s1 As SelectedObject In SS.Value
                If IsDBNull(s1) Then
                    Continue For
                End If
                ' Every selected entity is opened for write and transformed with the same matrix.
                Dim Eobj As Entity = Acctr.GetObject(s1.ObjectId, OpenMode.ForWrite)
                Eobj.TransformBy(MT)
            Next
            Acctr.Commit()
        End Using


    End Sub

    ''' <summary>
    ''' Asks for a width, clamps it to 0..100, stores it as the next default, and queues a
    ''' command-line script that carries the width. vbCr acts as Enter between tokens.
    ''' SendStringToExecute runs the script after this command returns, with the document activated
    ''' and without echo.
    ''' </summary>
    <CommandMethod("ELines")> _
    Public Shared Sub ppptt2()

        Dim prio As New PromptIntegerOptions("请输入管线线宽")
        prio.DefaultValue = ELines_LW
        Dim pr = CAD_Editor.GetInteger(prio)
        If pr.Status = PromptStatus.OK Then
            Dim I = ""
            Dim LW = pr.Value
            If LW < 0 Then
                LW = 0
            End If
            If LW > 100 Then
                LW = 100
            End If
            ELines_LW = LW
            Dim SB As New StringBuilder
            SB.Append("==# 管线宽度：")
            SB.Append(vbCr)
            SB.Append("==# 如果不知道怎么使用此功能，点击[运维助手\帮助\使用手册.doc]查看帮助！")
            SB.Append(vbCr)
            SB.Append("==# 自动将RT-CDSS里的所有""管线""设置成需要的宽度，选出的线沿直线方向的两个端线，依次连接，不计算角度！")
            SB.Append(vbCr)
            SB.Append("_onemessage" & vbCr & "@占位符%%@")
            SB.Append(vbCr)
            SB.Append("_setstyle" & vbCr & "W" & vbCr)
            ' The width is written as text right after the W reply, followed by two Enters.
            SB.Append(LW.ToString)
            SB.Append(vbCr)
            SB.Append(vbCr)
            SB.Append("@占位符%%@")
            SB.Append(vbCr)
            SB.Append("_onemessage")
            SB.Append(vbCr)
            CAD_Document.SendStringToExecute(SB.ToString, True, False, False) '//设置管线宽度


        End If
    End Sub
    ''' <summary>
    ''' Joins chain La onto chain Lb when one of La's ends lies within 1 unit, in both X and Y, of
    ''' one of Lb's ends. It adds La's points (without the shared one) to Lb in an order that keeps
    ''' Lb continuous. La is never modified. Both lists must be non-empty. It returns False and
    ''' leaves Lb unchanged when no ends match.
    ''' </summary>
    Private Shared Function Merge(ByRef La As List(Of Point2d), ByRef Lb As List(Of Point2d)) As Boolean


        Dim LaS = La(0)
        Dim LaE = La.Last
        Dim LbS = Lb(0)
        Dim LbE = Lb.Last

        Dim X = Math.Abs(LbS.X - LaS.X)
        Dim Y = Math.Abs(LbS.Y - LaS.Y)

        ' Start meets start: each point of La after the first is inserted at the front, pushing
        ' the previous one along, so La ends up reversed. Example: La = [P,Q,R] and Lb = [P,S]
        ' give [R,Q,P,S].
        If X < 1 And Y < 1 Then
            For i = 1 To La.Count - 1
                Lb.Insert(0, La(i))
            Next
            Return True
        End If
        X = Math.Abs(LbS.X - LaE.X)
        Y = Math.Abs(LbS.Y - LaE.Y)
        ' Lb's start meets La's end: inserting from the second-to-last point back to the first
        ' keeps La's order. Example: La = [P,Q,R] and Lb = [R,S] give [P,Q,R,S].
        If X < 1 And Y < 1 Then
            For i = La.Count - 2 To 0 Step -1
                Lb.Insert(0, La(i))
            Next
            Return True
        End If
        X = Math.Abs(LbE.X - LaS.X)
        Y = Math.Abs(LbE.Y - LaS.Y)
        ' Lb's end meets La's start: La's remaining points are appended in order.
        If X < 1 And Y < 1 Then
            For i = 1 To La.Count - 1
                Lb.Add(La(i))
            Next
            Return True
        End If
        X = Math.Abs(LbE.X - LaE.X)
        Y = Math.Abs(LbE.Y - LaE.Y)
        ' End meets end: La's points are appended in reverse, starting from its second-to-last
        ' point.
        If X < 1 And Y < 1 Then
            For i = La.Count - 2 To 0 Step -1
                Lb.Add(La(i))
            Next
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Repeatedly asks for a line, polyline or block reference. It reads the first data value of
    ''' the entity's ZX xdata and opens the edit dialog matching that value and the entity type. A
    ''' value or type with no match does nothing. Picked entities without ZX xdata are passed over
    ''' and the next pick is requested.
    ''' </summary>
    <CommandMethod("ZX")> _
    Public Sub DoubleClick()
        Dim A = Function()
                    Dim sp = "选择中心线"
                    Dim res = GetEntity(sp, New Type() {GetType(Line), GetType(Polyline), GetType(BlockReference)})
                    If res Is Nothing Then
                        Return False
                    End If
                    Using AcTrans = CAD_Transaction
                        ' The entity is opened for read and the dialogs share this transaction.
                        ' Disposing the transaction without Commit discards whatever a dialog
                        ' changed, so only OK (or No in the wall-stud case) keeps edits.
                        Dim E As Entity = AcTrans.GetObject(res.ObjectId, OpenMode.ForRead)
                        Dim X = E.GetXDataForApplication("ZX")
                        If X Is Nothing Then
                            Return True
                        End If

                        ' GetXDataForApplication returns the application name at index 0, so index
                        ' 1 holds the first data value, which picks the dialog.
                        Select Case X(1).Value
                            Case 1
                                If TypeOf E Is BlockReference Then
                                    Dim E2 = CType(E, BlockReference)
                                    Dim wF1 As New 墙体属性(E2, AcTrans)
                                    If wF1.ShowDialog = DialogResult.OK Then
                                        AcTrans.Commit()
                                    End If
                                End If
                            Case 2
                                If TypeOf E Is Line Then
                                    Dim wF2 As New 墙立筋编辑(CType(E, Line), X, False)
                                    Dim WD = wF2.ShowDialog()
                                    ' No applies 匹配立筋 to the entity's xdata, commits, and returns
                                    ' False, which ends the ZX loop.
                                    If WD = DialogResult.No Then
                                        墙立筋编辑.匹配立筋(E.XData.AsArray)
                                        AcTrans.Commit()
                                        Return False
                                    ElseIf WD = DialogResult.OK Then
                                        AcTrans.Commit()
                                    End If
                                ElseIf TypeOf E Is BlockReference Then
                                    Dim E2 = CType(E, BlockReference)
                                    Dim WF9 As New 墙体属性(E2, AcTrans, X)
                                    If WF9.ShowDialog = DialogResult.OK Then
                                        AcTrans.Commit()
                                    End If
                                End If
                            Case 11
                                If TypeOf E Is Line Then
                                    If New BarLineDialog(CType(E, Line), X).ShowDialog = DialogResult.OK Then
                                        AcTrans.Commit()
                                    End If
                                ElseIf TypeOf E Is Polyline Then
                                    Dim WF666 As New SlabDialog(CType(E, Polyline), X)
                                    If WF666.ShowDialog = DialogResult.OK Then

                                        AcTrans.Commit()
                                    End If
                                End If
                            Case 12
                                If TypeOf E Is Line Then
                                    Dim e3 = CType(E, Line)
                                    Dim wf As New GuJinDau(X)
                                    Dim D1 As New StirrupDialog(wf)
                                    If D1.ShowDialog = DialogResult.OK Then
                                        ' The xdata is replaced with the dialog's buffer only
                                        ' after OK and only when that buffer is not empty.
                                        ' Upgrading is needed because the entity was opened for
                                        ' read.
                                        If wf.isNull = False Then
                                            e3.UpgradeOpen()
                                            e3.XData = wf.Buff
                                            AcTrans.Commit()
                                        End If
                                    End If
                                End If
                            Case 14
                                If TypeOf E Is Polyline Then
                                    Dim FF = New 梁属性(CType(E, Polyline))
                                    If FF.ShowDialog = DialogResult.OK Then
                                        AcTrans.Commit()
                                    End If
                                End If
                        End Select

                    End Using
                    Return True
                End Function
        Do

        Loop While A()
    End Sub

    ''' <summary>
    ''' Splits each selected MText into one DBText per line at the same style, layer, color and
    ''' rotation, and erases the original.
    ''' </summary>
    <CommandMethod("ECTEXT")> _
    Public Shared Sub 多转单()
        Using AcTrans = CAD_Transaction
            Dim sftb(0) As TypedValue
            sftb.SetValue(New TypedValue(DxfCode.Start, "MTEXT"), 0)
            Dim sf As New SelectionFilter(sftb)
            Dim Res = CAD_Editor.GetSelection(sf)
            If Res.Status <> PromptStatus.OK Then
                Exit Sub
            End If
            Dim BlockTable As BlockTable = AcTrans.GetObject(CAD_Database.BlockTableId, OpenMode.ForRead)
            Dim BlockTableRecord As BlockTableRecord = AcTrans.GetObject(BlockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim SS = Res.Value


            For Each SelObj As SelectedObject In SS
                Dim E As MText = AcTrans.GetObject(SelObj.ObjectId, OpenMode.ForRead)
                If Not IsDBNull(SelObj) Then
                    ' Text gives the content without formatting codes, and it is split at line
                    ' breaks.
                    Dim MText = E.Text
                    MText = MText.Replace("\P÷", "\P ÷")
                    Dim ALists = MText.Split(vbCrLf)
                    Dim LocX = E.Location
                    Dim TextH = E.TextHeight
                    Dim AX = LocX.X
                    Dim AY = LocX.Y
                    Dim LocH = 0
                    Dim LocV = 0
                    ' Maps the MText attachment onto DBText modes. LocH is 0 left, 1 center, 2
                    ' right. LocV is 0 baseline (top row), 1 bottom, 2 middle. Middle and bottom
                    ' attachments still start their first line at Location and step downward.
                    Select Case E.Attachment
                        Case AttachmentPoint.TopCenter
                            LocH = 1
                        Case AttachmentPoint.TopRight
                            LocH = 2
                        Case AttachmentPoint.MiddleLeft
                            LocV = 2
                        Case AttachmentPoint.MiddleCenter
                            LocH = 1
                            LocV = 2
                        Case AttachmentPoint.MiddleRight
                            LocH = 2
                            LocV = 2
                        Case AttachmentPoint.BottomLeft
                            LocV = 1
                        Case AttachmentPoint.BottomMid
                            LocH = 1
                            LocV = 1
                        Case AttachmentPoint.BottomRight
                            LocH = 2
                            LocV = 1
                    End Select
                    ' For top-row attachments the first baseline is placed one text height
                    ' below Location.
                    If LocV = 0 Then
                        AY -= TextH
                    End If
                    Dim TX As Double = 0
                    If ALists.Length > 1 Then
                        ' TX spreads the height left over beyond the text lines evenly between
                        ' them. Example: ActualHeight 1000, TextH 250 and 3 lines give (1000 −
                        ' 750) / 2 = 125. With a top attachment the baselines then fall 250, 625
                        ' and 1000 below Location. A single line keeps TX at 0.
                        TX = (E.ActualHeight - ALists.Length * TextH) / (ALists.Length - 1)
                    End If


                    For i = 0 To ALists.Length - 1
                        ' Removes every ASCII letter or digit that is directly followed by a
                        ' period, then trims. Example: "1. Beam A." becomes "Beam".
                        ALists(i) = (New Regex("[A-Za-z0-9]\.")).Replace(ALists(i), "").Trim
                        If ALists(i) <> "" Then
                            Dim DBtext As New DBText
                            DBtext.SetDatabaseDefaults()
                            DBtext.Position = New Point3d(AX, AY, 0)
                            DBtext.Height = TextH
                            DBtext.TextString = ALists(i)
                            DBtext.TextStyleId = E.TextStyleId
                            DBtext.Layer = E.Layer
                            DBtext.Color = E.Color
                            DBtext.Rotation = E.Rotation
                            If LocH > 0 Or LocV > 0 Then
                                DBtext.HorizontalMode = LocH
                                DBtext.VerticalMode = LocV
                                DBtext.AlignmentPoint = DBtext.Position
                            End If
                            BlockTableRecord.AppendEntity(DBtext)
                            AcTrans.AddNewlyCreatedDBObject(DBtext, True)
                        End If
                        ' The step happens even for lines that ended up empty, so blank lines
                        ' still take their vertical space.
                        AY -= (TextH + TX)
                    Next
                End If
                ' The original MText is erased after its lines are written.
                E.UpgradeOpen()
                E.Erase(True)
            Next
            AcTrans.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Overwrites the xdata of each selected MText with application name PUUB_Word (group 1001) and
    ''' the 16-bit integer 13 (group 1070). The application name must be registered in the drawing
    ''' for the assignment to succeed.
    ''' </summary>
    <CommandMethod("EMTEXT")> _
    Public Shared Sub 多转单2()
        Using AcTrans = CAD_Transaction
            Dim sftb(0) As TypedValue
            sftb.SetValue(New TypedValue(DxfCode.Start, "MTEXT"), 0)
            Dim sf As New SelectionFilter(sftb)
            Dim Res = CAD_Editor.GetSelection(sf)
            If Res.Status <> PromptStatus.OK Then
                Exit Sub
            End If
            Dim BlockTable As BlockTable = AcTrans.GetObject(CAD_Database.BlockTableId, OpenMode.ForRead)
            Dim BlockTableRecord As BlockTableRecord = AcTrans.GetObject(BlockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim SS = Res.Value

            For Each SelObj As SelectedObject In SS
                Dim E As MText = AcTrans.GetObject(SelObj.ObjectId, OpenMode.ForRead)
                If IsDBNull(SelObj) Then
                    Continue For
                End If

                E.UpgradeOpen()
                Dim Rb As New ResultBuffer
                Rb.Add(New TypedValue(1001, "PUUB_Word"))
                Rb.Add(New TypedValue(1070, 13))
                E.XData = Rb
            Next

            AcTrans.Commit()
        End Using
    End Sub


    ''' <summary>
    ''' Hides every selected entity. The &lt;NOT … NOT&gt; filter keeps regions and MText out of the
    ''' selection, so they stay visible.
    ''' </summary>
    <CommandMethod("EHeldEntity")> _
    Public Sub HeldEntity()
        Using AcTrans = CAD_Transaction
            Dim sftb(2) As TypedValue
            sftb.SetValue(New TypedValue(DxfCode.Operator, "<NOT"), 0)
            sftb.SetValue(New TypedValue(DxfCode.Start, "REGION,MTEXT"), 1)
            sftb.SetValue(New TypedValue(DxfCode.Operator, "NOT>"), 2)
            Dim sf As New SelectionFilter(sftb)

            Dim Res = CAD_Editor.GetSelection(sf)
            If Res.Status <> PromptStatus.OK Then
                Exit Sub
            End If

            For Each SelObj As SelectedObject In Res.Value
                If IsDBNull(SelObj) Then
                    Continue For
                End If

                Dim Eobj As Entity = AcTrans.GetObject(SelObj.ObjectId, OpenMode.ForWrite)
                Eobj.Visible = False
            Next
            AcTrans.Commit()
        End Using


    End Sub

    ''' <summary>
    ''' Makes every hidden entity in the drawing visible without prompting. Group 60 equal to 1
    ''' marks an invisible entity; the OR wrapper around one condition acts as that condition alone.
    ''' </summary>
    <CommandMethod("EShowAllEntity")> _
    Public Sub ShowAllEntity()
        Using AcTrans = CAD_Transaction
            Dim sftb(2) As TypedValue
            sftb.SetValue(New TypedValue(DxfCode.Operator, "<OR"), 0)
            sftb.SetValue(New TypedValue(DxfCode.Visibility, 1), 1)
            sftb.SetValue(New TypedValue(DxfCode.Operator, "OR>"), 2)
            Dim sf As New SelectionFilter(sftb)
            Dim Res = CAD_Editor.SelectAll(sf)
            If Res.Status <> PromptStatus.OK Then
                Exit Sub
            End If
            Dim ss = Res.Value
            For Each SelObj As SelectedObject In ss
                If IsDBNull(SelObj) Then
                    Continue For
                End If
                Dim Eobj As Entity = AcTrans.GetObject(SelObj.ObjectId, OpenMode.ForWrite)
                Eobj.Visible = True
            Next
            AcTrans.Commit()
        End Using

    End Sub
    ''' <summary>
    ''' Reveals all hidden entities and records their IDs. It then asks for the ones to keep
    ''' (regions and MText cannot be picked) and hides every recorded entity that was not picked. A
    ''' cancelled second prompt hides all recorded entities again. If nothing is hidden, a message
    ''' is shown and the command stops.
    ''' </summary>
    <CommandMethod("EShowEntity")> _
    Public Sub ShowEntity()

        Dim sftb(2) As TypedValue
        sftb.SetValue(New TypedValue(DxfCode.Operator, "<OR"), 0)
        sftb.SetValue(New TypedValue(DxfCode.Visibility, 1), 1)
        sftb.SetValue(New TypedValue(DxfCode.Operator, "OR>"), 2)
        Dim sf As New SelectionFilter(sftb)
        Dim Res1 = CAD_Editor.SelectAll(sf)
        Dim ObjIDCollection As New ObjectIdCollection
        If Res1.Status <> PromptStatus.OK Then
            MsgBox("没有闭合的图形", MsgBoxStyle.OkOnly, "提示！")
            Exit Sub
        Else
            ObjIDCollection = New ObjectIdCollection(Res1.Value.GetObjectIds)
            Using Acctr = CAD_Transaction
                For Each x As ObjectId In ObjIDCollection
                    If IsDBNull(x) Then
                        Continue For
                    End If
                    Dim Eobj As Entity = Acctr.GetObject(x, OpenMode.ForWrite)
                    Eobj.Visible = True
                Next
                Acctr.Commit()
            End Using
        End If
        Dim sftb2(2) As TypedValue
        sftb2.SetValue(New TypedValue(DxfCode.Operator, "<NOT"), 0)
        sftb2.SetValue(New TypedValue(DxfCode.Start, "REGION,MTEXT"), 1)
        sftb2.SetValue(New TypedValue(DxfCode.Operator, "NOT>"), 2)
        Dim sf2 As New SelectionFilter(sftb2)

        Dim Res2 = CAD_Editor.GetSelection(sf2)
        Using AcTrans = CAD_Transaction
            If Res2.Status = PromptStatus.OK Then

                For Each SelObj As SelectedObject In Res2.Value
                    If IsDBNull(SelObj) Then
                        Continue For
                    End If
                    Dim Eobj As Entity = AcTrans.GetObject(SelObj.ObjectId, OpenMode.ForWrite)
                    ' Picked IDs are taken out of the recorded set, so only the unpicked ones are
                    ' hidden again below.
                    ObjIDCollection.Remove(SelObj.ObjectId)
                Next
            End If
            For Each x As ObjectId In ObjIDCollection
                If IsDBNull(x) Then
                    Continue For
                End If
                Dim Eobj As Entity = AcTrans.GetObject(x, OpenMode.ForWrite)
                Eobj.Visible = False
            Next
            AcTrans.Commit()

        End Using


    End Sub


    ''' <summary>
    ''' Normalizes selected text in two passes. The first pass turns attribute definitions into
    ''' DBText showing their tag. For each DBText it moves the insertion point onto the baseline
    ''' implied by the alignment, switches each used style's fonts and width factor, and rewrites
    ''' symbols as %% codes. The second pass, after the first commit, rebuilds as left-aligned text
    ''' any DBText whose stored position moved away from the point recorded for it.
    ''' </summary>
    <CommandMethod("ESetTextGuoBiao")> _
    Public Sub SetTextGuoBiao()
        Dim s500 As New List(Of Object)
        Using AcTrans = CAD_Transaction
            Dim sftb0(2) As TypedValue
            sftb0.SetValue(New TypedValue(DxfCode.Operator, "<NOT"), 0)
            sftb0.SetValue(New TypedValue(DxfCode.Start, "REGION,MTEXT"), 1)
            sftb0.SetValue(New TypedValue(DxfCode.Operator, "NOT>"), 2)

            Dim sf0 As New SelectionFilter(sftb0)
            Dim TEXTSTLSExt As New List(Of String)
            Dim TextStyleTable As TextStyleTable = AcTrans.GetObject(CAD_Database.TextStyleTableId, OpenMode.ForRead)
            Dim BlockTable As BlockTable = AcTrans.GetObject(CAD_Database.BlockTableId, OpenMode.ForRead)
            Dim BlockTableRecord As BlockTableRecord = AcTrans.GetObject(BlockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            Dim Res0 = CAD_Editor.GetSelection(sf0)
            If Res0.Status <> PromptStatus.OK Then
                Exit Sub
            End If

            For Each SelObj As SelectedObject In Res0.Value
                If IsDBNull(SelObj) Then
                    Continue For
                End If

                Dim Eobj As DBObject = AcTrans.GetObject(SelObj.ObjectId, OpenMode.ForWrite)

                If TypeOf Eobj Is AttributeDefinition Then

                    Dim AD As AttributeDefinition = Eobj
                    Dim newATT As New DBText
                    newATT.Position = AD.Position
                    newATT.Height = AD.Height
                    newATT.TextString = AD.Tag
                    newATT.Rotation = AD.Rotation
                    newATT.Layer = AD.Layer
                    newATT.Color = AD.Color
                    newATT.HorizontalMode = AD.HorizontalMode
                    newATT.VerticalMode = AD.VerticalMode
                    newATT.WidthFactor = AD.WidthFactor
                    Try
                        newATT.AlignmentPoint = AD.AlignmentPoint
                    Catch
                    End Try
                    newATT.TextStyleId = AD.TextStyleId
                    BlockTableRecord.AppendEntity(newATT)
                    AcTrans.AddNewlyCreatedDBObject(newATT, True)
                    AD.Erase(True)
                    Continue For
                ElseIf TypeOf Eobj Is DBText Then
                    Dim DBT = CType(Eobj, DBText)
                    Dim Ins = DBT.Position
                    If DBT.HorizontalMode <> 0 OrElse DBT.VerticalMode <> 0 Then
                        Dim tmM = To2d(DBT.AlignmentPoint)
                        ' dirV is the text's up direction (the Y axis rotated by Rotation). dTmp
                        ' is how far the alignment point lies above Position along that direction.
                        Dim dirV = New Vector2d(-System.Math.Sin(DBT.Rotation), +System.Math.Cos(DBT.Rotation))
                        Dim dTmp = (dirV.DotProduct(tmM - To2d(Ins)))
                        ' Top alignment subtracts a full height; middle alignment, or horizontal
                        ' mode 4, subtracts half a height. The remainder is the baseline's offset
                        ' from Position. Example: rotation 0, height 300, middle alignment and an
                        ' alignment point 400 above Position give 400 − 150 = 250, so Position
                        ' moves up 250.
                        If DBT.VerticalMode = 3 Then
                            dTmp -= DBT.Height
                        Else
                            If DBT.VerticalMode = 2 OrElse DBT.HorizontalMode = 4 Then
                                dTmp -= DBT.Height / 2
                            End If
                        End If

                        ' Offsets up to 1 unit are ignored.
                        If Math.Abs(dTmp) > 1 Then
                            DBT.Position = To3d(To2d(Ins) + dirV * dTmp)
                            Ins = DBT.Position
                        End If
                    End If


                    ' Stores the text object and the insertion point it should have. After this
                    ' transaction ends, the object is used only for its ObjectId.
                    s500.Add(New Object() {DBT, Ins.X, Ins.Y})


                    Dim UseXX = DBT.TextStyleName

                    ' Each style name is changed once per run. The style record itself is changed,
                    ' so every text in the drawing that uses the style gets the new fonts and X
                    ' scale 0.7.
                    If Not TEXTSTLSExt.Contains(UseXX) Then
                        TEXTSTLSExt.Add(UseXX)
                        Dim UseTSObj As TextStyleTableRecord = AcTrans.GetObject(DBT.TextStyleId, OpenMode.ForWrite)
                        UseTSObj.FileName = "XFX.SHX"
                        UseTSObj.BigFontFileName = "XFX_DA.SHX"
                        UseTSObj.XScale = 0.7
                    End If
                    Dim S = DBT.TextString
                    S = S.Replace(Chr(-23988), "%%c")

                    '如果想要灭杀某些字符，写在下面
                    S = S.Replace("ф", "%%c")
                    S = S.Replace("Φ", "%%c")
                    S = S.Replace("φ", "%%c")
                    S = S.Replace("°", "%%d")
                    S = S.Replace("±", "%%p")

                    S = S.Replace("＠", "@")
                    S = S.Replace("Ⅲ", "III")
                    S = S.Replace("Ⅱ", "II")
                    S = S.Replace("Ⅰ", "I")
                    S = S.Replace("Ⅳ", "IV")
                    S = S.Replace("ｧ", "o")
                    ' The trimmed string is written back only when a replacement changed
                    ' something; otherwise the text string is left as it was.
                    If S <> DBT.TextString Then
                        DBT.TextString = S.Trim
                    Else
                        DBT.TextStyleId = DBT.TextStyleId
                    End If

                End If
            Next
            AcTrans.Commit()
        End Using
        If s500.Count = 0 Then
            Exit Sub
        End If
        Using AcTrans2 = CAD_Transaction
            Dim BlockTable As BlockTable = AcTrans2.GetObject(CAD_Database.BlockTableId, OpenMode.ForRead)
            Dim BlockTableRecord As BlockTableRecord = AcTrans2.GetObject(BlockTable(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            For i = 0 To s500.Count - 1
                Dim asd = s500(i)
                Dim Text = CType(asd(0), DBText)
                Dim Xpos As Double = asd(1)
                Dim Ypos As Double = asd(2)
                Dim Text2 As DBText = AcTrans2.GetObject(Text.ObjectId, OpenMode.ForRead)
                Dim tmp2 = Text2.Position
                ' Exact comparison: any difference between the stored position and the recorded
                ' point causes the text to be recreated at the recorded point with default
                ' alignment, and the old text is erased.
                If tmp2.X <> Xpos OrElse tmp2.Y <> Ypos Then
                    Dim newtext As New DBText
                    newtext.Position = New Point3d(Xpos, Ypos, 0)
                    newtext.Height = Text2.Height
                    newtext.TextString = Text2.TextString
                    newtext.Layer = Text2.Layer
                    newtext.Rotation = Text2.Rotation
                    newtext.TextStyleId = Text2.TextStyleId
                    newtext.Color = Text2.Color
                    newtext.ColorIndex = Text2.ColorIndex
                    BlockTableRecord.AppendEntity(newtext)
                    AcTrans2.AddNewlyCreatedDBObject(newtext, True)
                    newtext.WidthFactor = Text2.WidthFactor
                    Text2.UpgradeOpen()
                    Text2.Erase(True)
                End If
            Next
            AcTrans2.Commit()
        End Using
    End Sub

    ''' <summary>
    ''' Writes the selected lines, texts, lightweight polylines, circles and arcs as &lt;Entity&gt;
    ''' elements under an &lt;Xml&gt; root. The string is passed to WriteTuXing and a beep follows.
    ''' Numbers are formatted with the current culture. Layer names and text are escaped for XML
    ''' attributes.
    ''' </summary>
    <CommandMethod("EJT")> _
    Public Sub XiangWanJeTu()

        Dim S = "<?xml version=""1.0"" encoding=""utf-8"" ?><Xml>"
        Using AcTrans = CAD_Transaction

            Dim sftb0(6) As TypedValue
            sftb0.SetValue(New TypedValue(DxfCode.Operator, "<OR"), 0)
            sftb0.SetValue(New TypedValue(DxfCode.Start, "LINE"), 1)
            sftb0.SetValue(New TypedValue(DxfCode.Start, "TEXT"), 2)
            sftb0.SetValue(New TypedValue(DxfCode.Start, "LWPOLYLINE"), 3)
            sftb0.SetValue(New TypedValue(DxfCode.Start, "ARC"), 4)
            sftb0.SetValue(New TypedValue(DxfCode.Start, "CIRCLE"), 5)
            sftb0.SetValue(New TypedValue(DxfCode.Operator, "OR>"), 6)

            Dim sf0 As New SelectionFilter(sftb0)
            Dim Res0 = CAD_Editor.GetSelection(sf0)

            If Res0.Status = PromptStatus.OK Then
                For Each SelObj As SelectedObject In Res0.Value
                    If IsDBNull(SelObj) Then
                        Continue For
                    End If

                    Dim Eobj As Entity = AcTrans.GetObject(SelObj.ObjectId, OpenMode.ForRead)

                    Dim SD As String
                    If TypeOf Eobj Is Line Then
                        Dim Eobj2 As Line = Eobj
                        SD = "<Entity LX=""Line"" IsArcPoint=""No"" StartX=""{0}"" StartY=""{1}"" EndX=""{2}"" EndY=""{3}"" Line_Color=""{4}"" Line_Layer=""{5}""/>"
                        S += vbLf & String.Format(SD, Eobj2.StartPoint.X, Eobj2.StartPoint.Y, Eobj2.EndPoint.X, Eobj2.EndPoint.Y,
                                   GetColor(Eobj2), Escape(Eobj2.Layer))
                    ElseIf TypeOf Eobj Is DBText Then
                        Dim Eobj2 As DBText = Eobj
                        SD = "<Entity LX=""Text"" Text=""{0}"" TX=""{1}"" TY=""{2}"" Text_H=""{3}"" Text_R=""{4}"" Text_W=""{5}"" Text_C=""{6}"" Text_L=""{7}""/>"
                        Dim T1 = Eobj2.TextString

                        '如果想要灭杀某些字符，写在下面
                        T1 = T1.Replace("ф", "%%c")
                        T1 = T1.Replace("°", "%%d")
                        T1 = T1.Replace("±", "%%p")

                        T1 = T1.Replace("＠", "@")
                        T1 = T1.Replace("Ⅲ", "III")
                        T1 = Security.SecurityElement.Escape(T1)
                        S += vbLf & String.Format(SD, T1, Eobj2.Position.X, Eobj2.Position.Y, Eobj2.Height, Eobj2.Rotation, Eobj2.WidthFactor,
                                   GetColor(Eobj2), Escape(Eobj2.Layer))
                    ElseIf TypeOf Eobj Is Polyline Then
                        Dim Eobj2 As Polyline = Eobj
                        SD = "<Entity LX=""Polyline"" IsArcPoint=""No"" Vertices=""{0}"" Width=""{1}"" Sc=""{2}"" Line_Color=""{3}"" Line_Layer=""{4}""/>"
                        Dim TS = ""
                        For i = 0 To Eobj2.NumberOfVertices - 1
                            Dim VT = Eobj2.GetPoint2dAt(i)
                            If i > 0 Then
                                TS += "_"
                            End If
                            ' Vertices are written as "x,y" pairs joined by underscores. Only the
                            ' end width of the first segment and the closed flag (True or False)
                            ' are written; bulges are not exported.
                            TS += VT.X & "," & VT.Y
                        Next
                        S += vbLf & String.Format(SD, TS, Eobj2.GetEndWidthAt(0), Eobj2.Closed, GetColor(Eobj2), Escape(Eobj2.Layer))
                    ElseIf TypeOf Eobj Is Circle Then
                        Dim Eobj2 As Circle = Eobj
                        SD = "<Entity LX=""Circle"" Vertices=""{0}"" Radius=""{1}""   Line_Color=""{2}"" Line_Layer=""{3}""/>"
                        Dim VG = Eobj2.Center.X & "," & Eobj2.Center.Y
                        S += vbLf & String.Format(SD, VG, Eobj2.Radius, GetColor(Eobj2), Escape(Eobj2.Layer))
                    ElseIf TypeOf Eobj Is Arc Then
                        Dim Eobj2 As Arc = Eobj
                        SD = "<Entity LX=""Arc"" Vertices=""{0}"" Radius=""{1}""  Start_Angle=""{2}"" End_Angle=""{3}""  Line_Color=""{4}"" Line_Layer=""{5}""/>"
                        Dim VG = Eobj2.Center.X & "," & Eobj2.Center.Y
                        S += vbLf & String.Format(SD, VG, Eobj2.Radius, Eobj2.StartAngle, Eobj2.EndAngle, GetColor(Eobj2), Escape(Eobj2.Layer))
                    End If
                Next
                AcTrans.Commit()
            End If
        End Using
        If S.Length > 10 Then
            S += "</Xml>"
            WriteTuXing(S)
        End If

        Beep()
    End Sub

    ''' <summary>
    ''' Returns the entity's effective color as "R,G,B". ByBlock becomes white, and ByLayer is
    ''' resolved through the layer record. Pure black from either source is also written as white.
    ''' </summary>
    Private Function GetColor(ByVal Eobj As Entity) As String
        If Eobj.Color.IsByBlock Then
            Return "255,255,255"
        Else
            Dim R As Byte = 0
            Dim G As Byte = 0
            Dim B As Byte = 0

            If Eobj.Color.IsByLayer Then
                ' A separate transaction is opened only to read the layer record; it is disposed
                ' without a commit.
                Using AcTrans = CAD_Transaction
                    Dim LayObj As LayerTableRecord = AcTrans.GetObject(Eobj.LayerId, OpenMode.ForRead)
                    R = LayObj.Color.ColorValue.R
                    G = LayObj.Color.ColorValue.G
                    B = LayObj.Color.ColorValue.B
                End Using
                If R = 0 And G = 0 And B = 0 Then
                    Return "255,255,255"
                Else
                    Return R & "," & G & "," & B
                End If
            Else
                R = Eobj.Color.ColorValue.R
                G = Eobj.Color.ColorValue.G
                B = Eobj.Color.ColorValue.B
                If R = 0 And G = 0 And B = 0 Then
                    Return "255,255,255"
                Else
                    Return R & "," & G & "," & B
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Same color rules as GetColor, returned as an opaque System.Drawing color for the binary
    ''' export.
    ''' </summary>
    Private Function GetColor2(ByVal Eobj As Entity) As Drawing.Color
        If Eobj.Color.IsByBlock Then
            Return Drawing.Color.FromArgb(255, 255, 255, 255)
        Else
            Dim R As Byte = 0
            Dim G As Byte = 0
            Dim B As Byte = 0

            If Eobj.Color.IsByLayer Then
                Using AcTrans = CAD_Transaction
                    Dim LayObj As LayerTableRecord = AcTrans.GetObject(Eobj.LayerId, OpenMode.ForRead)
                    R = LayObj.Color.ColorValue.R
                    G = LayObj.Color.ColorValue.G
                    B = LayObj.Color.ColorValue.B
                End Using
                If R = 0 And G = 0 And B = 0 Then
                    Return Drawing.Color.FromArgb(255, 255, 255, 255)
                Else
                    Return Drawing.Color.FromArgb(255, R, G, B)
                End If
            Else
                R = Eobj.Color.ColorValue.R
                G = Eobj.Color.ColorValue.G
                B = Eobj.Color.ColorValue.B
                If R = 0 And G = 0 And B = 0 Then
                    Return Drawing.Color.FromArgb(255, 255, 255, 255)
                Else
                    Return Drawing.Color.FromArgb(255, R, G, B)
                End If
            End If
        End If
    End Function


    ''' <summary>
    ''' Explodes a block reference into model space and collects the results in outes when outes is
    ''' not Nothing. When IsTailoring returns True, only pieces that fall inside ExtX are kept and
    ''' the rest are erased; otherwise everything is kept. The reference passed in is not erased
    ''' here.
    ''' </summary>
    Private Sub ExplodeBlockA(ByVal block As BlockReference, ByVal acTrans As Transaction, ByVal acBlkTblRec As BlockTableRecord, ByVal outes As List(Of Entity))
        Dim ExtX As New Extents2d
        If IsTailoring(acTrans, block, ExtX) Then
            CAD_Editor.WriteMessage("是裁剪图块" & ExtX.MinPoint.ToString & "   " & ExtX.MaxPoint.ToString)
            Dim ents = New List(Of Entity)
            ExplodeBlockB(block, acTrans, acBlkTblRec, ents)

            Dim ents2 = New List(Of Entity)
            For i = 0 To ents.Count - 1
                If ents(i) Is Nothing Then Continue For
                If TypeOf ents(i) Is BlockReference Then
                    Dim ent2 = New List(Of Entity)
                    ExplodeBlockA(CType(ents(i), BlockReference), acTrans, acBlkTblRec, ent2)
                    CType(ents(i), BlockReference).Erase(True)
                    ents2.AddRange(ent2)
                    ents(i) = Nothing
                End If
            Next

            ents.AddRange(ents2)
            For Each ent In ents


                If ent Is Nothing Then
                    Continue For
                ElseIf TypeOf ent Is Dimension Then
                    Dim dm = CType(ent, Dimension)
                    ' A dimension is kept only when its text position lies inside ExtX.
                    If Contains(ExtX, dm.TextPosition) Then
                        If Not outes Is Nothing Then
                            outes.Add(ent)
                        End If
                    Else
                        ent.Erase(True)
                    End If
                Else
                    Dim ext3 As Extents3d
                    ' Entities without computable extents are erased.
                    Try
                        ext3 = ent.GeometricExtents
                    Catch
                        ent.Erase(True)
                        Continue For
                    End Try

                    ' Both zero width and zero height are needed for erasure. A horizontal line
                    ' has zero height but positive width, so it is kept.
                    If ext3.MaxPoint.X - ext3.MinPoint.X <= 0 AndAlso
                        ext3.MaxPoint.Y - ext3.MinPoint.Y <= 0 Then
                        ent.Erase(True)
                        Continue For
                    End If
                    ' Other entities are kept when Inter returns True for their extents against
                    ' ExtX.
                    If Inter(ExtX, To2d(ext3)) Then
                        If Not outes Is Nothing Then
                            outes.Add(ent)
                        End If
                    Else
                        ent.Erase(True)
                    End If
                End If

            Next
        Else
            '不需要检测
            ExplodeBlockB(block, acTrans, acBlkTblRec, outes)
        End If
    End Sub
    ''' <summary>
    ''' Copies the reference's attributes into standalone DBText, then appends clones of the
    ''' exploded geometry to the given block record. Nested references are handed back to
    ''' ExplodeBlockA and then erased. When outes is Nothing the entities are still added to the
    ''' drawing but not collected.
    ''' </summary>
    Private Sub ExplodeBlockB(ByVal e As BlockReference, ByVal acTrans As Transaction, ByVal acBlkTblRec As BlockTableRecord, ByVal outes As List(Of Entity))
        Dim attcoll = e.AttributeCollection
        If attcoll.Count > 0 Then
            For Each attid As ObjectId In attcoll
                If attid.IsNull Then
                    Continue For
                End If
                ' Attribute references are read as DBText so that their text properties can be
                ' copied field by field.
                Dim AttRef = CType(acTrans.GetObject(attid, OpenMode.ForRead), DBText)
                Dim NewAtt = New DBText
                NewAtt.Position = AttRef.Position
                NewAtt.Height = AttRef.Height
                NewAtt.TextString = AttRef.TextString
                NewAtt.Rotation = AttRef.Rotation
                NewAtt.Layer = AttRef.Layer
                NewAtt.Color = AttRef.Color
                NewAtt.HorizontalMode = AttRef.HorizontalMode
                NewAtt.VerticalMode = AttRef.VerticalMode
                NewAtt.WidthFactor = AttRef.WidthFactor

                Try
                    ' Setting the alignment point can throw for some alignments; that failure is
                    ' ignored and the text keeps its position.
                    NewAtt.AlignmentPoint = AttRef.AlignmentPoint
                Catch
                End Try
                NewAtt.TextStyleId = AttRef.TextStyleId


                acBlkTblRec.AppendEntity(NewAtt)
                acTrans.AddNewlyCreatedDBObject(NewAtt, True)
                If Not outes Is Nothing Then
                    outes.Add(NewAtt)
                End If


            Next

        End If

        Dim explodedEnts = New DBObjectCollection()
        e.Explode(explodedEnts)
        For Each explodedEnt As Entity In explodedEnts
            ' Attributes were already converted above, so exploded attribute objects are skipped
            ' to avoid duplicates.
            If (TypeOf explodedEnt Is AttributeDefinition) OrElse (TypeOf explodedEnt Is AttributeReference) Then Continue For
            ' Explode yields objects that are not in the database; a clone of each is what gets
            ' appended.
            Dim newEnt As Entity = CType(explodedEnt.Clone, Entity)
            Try
                acBlkTblRec.AppendEntity(newEnt)
                acTrans.AddNewlyCreatedDBObject(newEnt, True)
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                CAD_Editor.WriteMessage("添加块中实体失败：" & ex.Message)
            End Try
            If TypeOf explodedEnt Is BlockReference Then
                Try
                    ExplodeBlockA(CType(newEnt, BlockReference), acTrans, acBlkTblRec, outes)
                    newEnt.Erase(True)
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    CAD_Editor.WriteMessage("添加块中实体失败：" & ex.Message)
                End Try
            Else
                If outes Is Nothing Then Continue For
                outes.Add(newEnt)
            End If
        Next

    End Sub


    ''' <summary>
    ''' Builds a command string that inserts a drawing file. When the picked entity's runtime class
    ''' is exactly Line or Polyline, it also appends a LISP expression and the reply that runs it.
    ''' The string is sent to the command line with echo on.
    ''' </summary>
    <CommandMethod("ETZPOJIAI")>
    Public Shared Sub FENINSERT2()
        Dim S = "Insert -g ""打断破基墙.dwg"""
        Dim re = GetEntity("选择墙线", New Type() {})
        If re Is Nothing Then
            Exit Sub
        End If
        Using AcTrans = CAD_Transaction
            Dim e1 As Entity = AcTrans.GetObject(re.ObjectId, OpenMode.ForRead)
            Dim Ename = e1.GetType.Name
            If Ename = "Line" Or Ename = "Polyline" Then
                ' The handle is converted to hexadecimal text.
                Dim han = Convert.ToString(e1.Handle.Value, 16)
                Const ex = "(lambda(ekkkk /)(defun c:\uF1BA (/  HHHHH)(setq HHHHH '~0)(while (and HHHHH (setq HHHHH (IF (= 1 (sssetfirst nil nil))HHHHH (ssnames))))(entmake)(entmake (subst (cons 330 2)(assoc 330 HHHHH)(entget (cdr(assoc 330 HHHHH)))))(ssdelete HHHHH) (entdel (cdr (assoc 330 HHHHH))))) (VL-CMDF """"))(c:\uF1BA))"
                S += String.Format(ex, han) & "F1BA{RETURN}"
            End If
        End Using
        CAD_Document.SendStringToExecute(S, True, False, True)
    End Sub

    ''' <summary>
    ''' Exports the pickfirst selection to the clipboard as one binary record. The record is a fixed
    ''' 11-byte header and a 4-byte entity count, followed by one block per line, lightweight
    ''' polyline or non-empty DBText. Only an Error status stops the command before the export.
    ''' </summary>
    <CommandMethod("ECP", CommandFlags.UsePickSet)>
    Public Sub E_COPY_ENTITY()
        Dim doc = Core.Application.DocumentManager.MdiActiveDocument
        Dim ed = doc.Editor
        Dim sset = ed.SelectImplied()
        If (sset.Status = PromptStatus.Error) Then Exit Sub

        Dim ms = New System.IO.MemoryStream()
        Dim bytes() As Byte = {&H1, &H3, &H7, &H8, &H0, &H8, &H8, &H7, &H8, &H3, &H3}
        ms.Write(bytes, 0, bytes.Length)
        ' Placeholder for the count at offsets 11–14. It is patched once the number of written
        ' blocks is known.
        WriteInt32(0, ms)

        Dim count = 0
        Using tr = CAD_Transaction
            For Each SO As SelectedObject In sset.Value
                If IsDBNull(SO) Then
                    Continue For
                End If

                Dim e As Entity = tr.GetObject(SO.ObjectId, OpenMode.ForRead)
                If e Is Nothing Then Continue For

                Dim tMS As System.IO.MemoryStream = Nothing

                If TypeOf e Is Line Then
                    Dim sl = CType(e, Line)
                    tMS = Write_Line(sl)
                ElseIf TypeOf e Is Polyline Then
                    Dim sL = CType(e, Polyline)
                    tMS = Write_Polyline(sL)
                ElseIf TypeOf e Is DBText Then
                    Dim sL = CType(e, DBText)
                    If Not String.IsNullOrEmpty(sL.TextString) Then
                        Dim textsty = CType(tr.GetObject(sL.TextStyleId, OpenMode.ForWrite), TextStyleTableRecord)
                        ' The style's XScale is written in place of the text's own width factor.
                        tMS = Write_DBText(sL, (textsty).XScale)
                    End If
                End If

                ' A writer that failed returns Nothing, so that entity is neither written nor
                ' counted.
                If Not tMS Is Nothing Then
                    tMS.WriteTo(ms)
                    tMS.Dispose()
                    count += 1
                End If
            Next
        End Using
        If count > 0 Then
            bytes = ms.ToArray()

            ' The count is patched in the byte order BitConverter uses: 3 entities give 03 00 00
            ' 00 at offsets 11–14. With no blocks written, nothing goes to the clipboard.
            Dim tByte = BitConverter.GetBytes(count)
            bytes(11) = tByte(0)
            bytes(12) = tByte(1)
            bytes(13) = tByte(2)
            bytes(14) = tByte(3)

            ' The byte array is put on the clipboard with copy set to True, so it stays there
            ' after the program ends.
            System.Windows.Clipboard.SetDataObject(bytes, True)
            Beep()
        End If
        ms.Dispose()
    End Sub

    ''' <summary>
    ''' Text block: tag "_t", color and layer, anchor point, string, height, rotation, X scale, and
    ''' an Int16 alignment code. Position is the anchor for left baseline text and AlignmentPoint
    ''' for every other alignment.
    ''' </summary>
    Private Function Write_DBText(ByVal t As DBText, ByVal XScale As Double) As System.IO.MemoryStream
        Dim tMS As New System.IO.MemoryStream
        Try
            WriteString("_t", tMS)
            Write_Base(t, tMS)

            Dim hMode = t.HorizontalMode
            Dim vMode = t.VerticalMode
            Dim AlignmentPoint As Integer = 0

            Dim ixx = 0
            ' The low two bits give horizontal alignment (0 left, 1 center or middle, 2 right).
            ' Bits 2–3 give vertical alignment (0 baseline or bottom, 1 middle, 2 top). Example:
            ' right and top give 2 + (2 << 2) = 10.
            If (hMode = TextHorizontalMode.TextMid OrElse hMode = TextHorizontalMode.TextCenter) Then
                AlignmentPoint = 1
            ElseIf (hMode = TextHorizontalMode.TextRight) Then
                AlignmentPoint = 2
            End If

            If (vMode = TextVerticalMode.TextVerticalMid) Then
                ixx = 1
            ElseIf (vMode = TextVerticalMode.TextTop) Then
                ixx = 2
            End If

            If (AlignmentPoint = 0 And ixx = 0) Then
                WritePoint3d(t.Position, tMS)
            Else
                WritePoint3d(t.AlignmentPoint, tMS)
            End If

            WriteString(t.TextString, tMS)
            WriteDouble((t.Height), tMS)
            WriteDouble(t.Rotation, tMS)
            WriteDouble(XScale, tMS)

            AlignmentPoint += ixx << 2
            WriteInt16(AlignmentPoint, tMS)

            Return tMS
        Catch
            tMS.Dispose()
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Polyline block: tag "_l", color and layer, constant width, closed byte, and vertex count.
    ''' Then X, Y and bulge follow for each vertex, 24 bytes per vertex.
    ''' </summary>
    Private Function Write_Polyline(ByVal L As Polyline) As System.IO.MemoryStream
        Dim tMS As New System.IO.MemoryStream
        Try
            WriteString("_l", tMS)
            Write_Base(L, tMS)

            Dim lvcount = L.NumberOfVertices
            WriteDouble(L.ConstantWidth, tMS)
            WriteBool(L.Closed, tMS)
            WriteInt32(lvcount, tMS)

            For i = 0 To lvcount - 1
                WritePoint2d(L.GetPoint2dAt(i), tMS)
                WriteDouble(L.GetBulgeAt(i), tMS)

            Next


            Return tMS
        Catch
            tMS.Dispose()
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Line block: tag "_L", color and layer, then start and end points of 24 bytes each.
    ''' </summary>
    Private Function Write_Line(ByVal L As Line) As System.IO.MemoryStream
        Dim tMS As New System.IO.MemoryStream
        Try
            WriteString("_L", tMS)
            Write_Base(L, tMS)
            WritePoint3d(L.StartPoint, tMS)
            WritePoint3d(L.EndPoint, tMS)
            Return tMS
        Catch
            tMS.Dispose()
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Common prefix of every block: the ARGB color as an Int32, then the layer name. Layer "0" is
    ''' written as a zero length, the same encoding as an empty string.
    ''' </summary>
    Private Sub Write_Base(ByVal e As Entity, ByVal f As System.IO.MemoryStream)
        WriteInt32(GetColor2(e).ToArgb, f)
        If e.Layer = "0" Then
            WriteInt32(0, f)
        Else
            WriteString(e.Layer, f)
        End If
    End Sub

    ''' <summary>
    ''' Writes an Int32 byte count, then the UTF-16 bytes; "AB" becomes 4 followed by 41 00 42 00.
    ''' Null or empty writes only the zero count.
    ''' </summary>
    Private Sub WriteString(ByVal s As String, ByVal f As System.IO.MemoryStream)
        If String.IsNullOrEmpty(s) Then
            WriteInt32(0, f)
        Else
            Dim temp = System.Text.Encoding.Unicode.GetBytes(s)
            WriteInt32(temp.Length, f)
            f.Write(temp, 0, temp.Length)
        End If
    End Sub

    Private Sub WriteBool(ByVal i As Boolean, ByVal f As System.IO.MemoryStream)
        f.WriteByte(IIf(i, 1, 0))
    End Sub

    Private Sub WriteInt16(ByVal i As Short, ByVal f As System.IO.MemoryStream)
        f.Write(BitConverter.GetBytes(i), 0, 2)
    End Sub

    Private Sub WriteInt32(ByVal i As Int32, ByVal f As System.IO.MemoryStream)
        f.Write(BitConverter.GetBytes(i), 0, 4)
    End Sub

    Private Sub WriteDouble(ByVal i As Double, ByVal f As System.IO.MemoryStream)
        f.Write(BitConverter.GetBytes(i), 0, 8)
    End Sub

    ''' <summary>
    ''' Only X and Y are taken; Z is always written as 0, so exported geometry is flattened.
    ''' </summary>
    Private Sub WritePoint3d(ByVal p As Point3d, ByVal f As System.IO.MemoryStream)
        WriteDouble(p.X, f)
        WriteDouble(p.Y, f)
        WriteDouble(0, f)
    End Sub

    Private Sub WritePoint2d(ByVal p As Point2d, ByVal f As System.IO.MemoryStream)
        WriteDouble(p.X, f)
        WriteDouble(p.Y, f)
    End Sub

    ''' <summary>
    ''' Counts the selected single-line texts by their ToABC key, keeping only keys that contain the
    ''' remembered filter (all keys when the filter is empty). It then writes one red line of text
    ''' per key with its count, stacked downward from a picked point. A Return inside the
    ''' transaction block leaves without a commit, so nothing is added.
    ''' </summary>
    <CommandMethod("EGOUJANTJ")>
    Public Shared Sub Goujiantongjiji()
        Dim opt As New PromptStringOptions("请选择需要统计的起始三字码")
        opt.DefaultValue = Goujiantongjiji_T
        Dim res = CAD_Editor.GetString(opt)
        If res.Status <> PromptStatus.OK Then
            Return
        End If

        Goujiantongjiji_T = res.StringResult.Trim

        Using AcTrans = CAD_Transaction
            Dim sftb(0) As TypedValue
            sftb.SetValue(New TypedValue(DxfCode.Start, "TEXT"), 0)
            Dim sf As New SelectionFilter(sftb)

            Dim Res1 = CAD_Editor.GetSelection(sf)

            If Res1.Status <> PromptStatus.OK Then
                Return
            End If

            Dim SelectSet = Res1.Value


            Dim AD As New Dictionary(Of String, Integer)
            Dim AL As New List(Of String)

            For Each SelObj As SelectedObject In SelectSet
                If IsDBNull(SelObj) Then
                    Continue For
                End If
                Dim Text As DBText = AcTrans.GetObject(SelObj.ObjectId, OpenMode.ForRead)
                Dim Key = ToABC(Text.TextString)
                If Goujiantongjiji_T = "" OrElse Key.Contains(Goujiantongjiji_T) Then

                    ' AD holds the counts, and AL records each key once in first-seen order until
                    ' it is sorted with SortText.
                    If AD.ContainsKey(Key) Then
                        AD(Key) += 1
                    Else
                        AD.Add(Key, 1)
                        AL.Add(Key)
                    End If
                End If
            Next

            If AD.Count = 0 Then
                Return
            End If

            Dim pr = GetPoint("请指定标注高度点", Nothing)
            If pr.HasValue = False Then
                Return
            End If

            Dim temp = pr.Value
            '定义底点基点
            Dim BV2 As New Point3d(temp.X, pr.Value.Y, 0)

            AL.Sort(AddressOf SortText)


            For i = 0 To AL.Count - 1
                ' Each line moves 250 units down before it is placed, so the first text sits 250
                ' below the picked point. With a height of 200, successive lines keep a 50-unit
                ' gap.
                BV2 -= New Vector3d(0, 250, 0)
                Dim DBAL As New DBText
                DBAL.TextString = AL(i) & "数量：" & AD(AL(i))
                DBAL.SetDatabaseDefaults()
                DBAL.Position = BV2
                DBAL.Height = 200
                DBAL.ColorIndex = 1
                AppendEntity(AcTrans, DBAL)
                AcTrans.AddNewlyCreatedDBObject(DBAL, True)
            Next

            AcTrans.Commit()
        End Using
    End Sub
End Class
