Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports System.IO
Imports System.Text.RegularExpressions

''' <summary>
''' The plug-in's shared helpers: the active document, editor and database, prompts, geometry,
''' rebar symbols, extended data and small stream and text helpers.
''' </summary>
Public Module NetCadModule
    ''' <summary>Extended data application names of the polyline beams and the bar labels.</summary>
    Public Const ECadData As String = "ECadData"
    Public Const PENAME_A3 As String = "PENAME_A3"
    Public Const PENAME_A4 As String = "PENAME_A4"
    Public Const PENAME_A6 As String = "PENAME_A6"
    ''' <summary>Settings section and keys of the wall hooks.</summary>
    Public Const BZTK As String = "BZTK"
    Public Const WG1Key As String = "WG1"
    Public Const WG2Key As String = "WG2"
    ''' <summary>The empty bar spec: the value of text that does not parse, and of a wrong entry.</summary>
    Public ReadOnly RR_丝口 As New SL2_JB2_ZJ2_JJ
    Public ReadOnly RR_ErrorJB As New SL2_JB2_ZJ2_JJ
    ''' <summary>Every application name the plug-in tags entities with.</summary>
    Private ReadOnly AppNames As String() = {"ds", "L", "c", "ZX", "Cg_Jzb", "GJFENG", "EWDSM50", "PUUB_Word", "AI秦_墙体", ECadData, PENAME_A3, PENAME_A4, PENAME_A6}

    Public ReadOnly Property CAD_Document As Document
        Get
            Return Application.DocumentManager.MdiActiveDocument
        End Get
    End Property
    Public ReadOnly Property CAD_Editor As Editor
        Get
            Return CAD_Document.Editor
        End Get
    End Property
    Public ReadOnly Property CAD_Database As Database
        Get
            Return CAD_Document.Database
        End Get
    End Property
    ''' <summary>The late-bound application object (menus, toolbars, layers).</summary>
    Public ReadOnly Property COM_Application As Object
        Get
            Return Application.AcadApplication
        End Get
    End Property
    ''' <summary>A new transaction on the active drawing; the caller disposes it.</summary>
    Public Function CAD_Transaction() As Transaction
        Return CAD_Database.TransactionManager.StartTransaction()
    End Function

    ''' <summary>Asks for one entity of the given types (any type when none is given); Nothing when cancelled.</summary>
    Public Function GetEntity(ByVal msg As String, ByVal types As Type()) As PromptEntityResult
        Dim opt As New PromptEntityOptions(msg)
        For Each t In types
            opt.AddAllowedClass(t, False)
        Next
        Dim res = CAD_Editor.GetEntity(opt)
        If res.Status <> PromptStatus.OK Then Return Nothing
        Return res
    End Function

    ''' <summary>Asks for a point, with a rubber band from base when given; Nothing when cancelled.</summary>
    Public Function GetPoint(ByVal msg As String, ByVal base As Point3d?) As Point3d?
        Dim opt As New PromptPointOptions(msg)
        If base.HasValue Then
            opt.BasePoint = base.Value
            opt.UseBasePoint = True
        End If
        Dim res = CAD_Editor.GetPoint(opt)
        If res.Status <> PromptStatus.OK Then Return Nothing
        Return res.Value
    End Function

    ''' <summary>Adds the layer to the active drawing unless it is there.</summary>
    Public Sub AddLayer(ByVal name As String)
        Using tr = CAD_Transaction()
            Dim lt As LayerTable = tr.GetObject(CAD_Database.LayerTableId, OpenMode.ForRead)
            If Not lt.Has(name) Then
                lt.UpgradeOpen()
                Dim rec As New LayerTableRecord With {.Name = name}
                lt.Add(rec)
                tr.AddNewlyCreatedDBObject(rec, True)
            End If
            tr.Commit()
        End Using
    End Sub

    ''' <summary>Appends the entity to model space; the caller adds it to the transaction.</summary>
    Public Function AppendEntity(ByVal tr As Transaction, ByVal ent As Entity) As ObjectId
        Dim bt As BlockTable = tr.GetObject(CAD_Database.BlockTableId, OpenMode.ForRead)
        Dim btr As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
        Return btr.AppendEntity(ent)
    End Function

    Public Function To2d(ByVal p As Point3d) As Point2d
        Return New Point2d(p.X, p.Y)
    End Function
    Public Function To2d(ByVal e As Extents3d) As Extents2d
        Return New Extents2d(To2d(e.MinPoint), To2d(e.MaxPoint))
    End Function
    Public Function To3d(ByVal p As Point2d) As Point3d
        Return New Point3d(p.X, p.Y, 0)
    End Function

    ''' <summary>Turns p about base by the angle whose sine and cosine are given.</summary>
    Public Function Rotation(ByVal p As Point2d, ByVal base As Point2d, ByVal sin As Double, ByVal cos As Double) As Point2d
        Dim x = p.X - base.X, y = p.Y - base.Y
        Return New Point2d(base.X + x * cos - y * sin, base.Y + x * sin + y * cos)
    End Function
    Public Function Rotation(ByVal p As Double(), ByVal base As Double(), ByVal sin As Double, ByVal cos As Double) As Double()
        Dim r = Rotation(New Point2d(p(0), p(1)), New Point2d(base(0), base(1)), sin, cos)
        Return {r.X, r.Y}
    End Function
    ''' <summary>The vector turned a quarter turn anticlockwise.</summary>
    Public Function R90(ByVal v As Vector2d) As Vector2d
        Return New Vector2d(-v.Y, v.X)
    End Function

    Public Function Contains(ByVal e As Extents2d, ByVal p As Point3d) As Boolean
        Return p.X >= e.MinPoint.X AndAlso p.X <= e.MaxPoint.X AndAlso p.Y >= e.MinPoint.Y AndAlso p.Y <= e.MaxPoint.Y
    End Function
    ''' <summary>Whether two boxes overlap.</summary>
    Public Function Inter(ByVal a As Extents2d, ByVal b As Extents2d) As Boolean
        Return a.MinPoint.X <= b.MaxPoint.X AndAlso b.MinPoint.X <= a.MaxPoint.X AndAlso a.MinPoint.Y <= b.MaxPoint.Y AndAlso b.MinPoint.Y <= a.MaxPoint.Y
    End Function
    ''' <summary>Whether the reference carries a clip boundary (ACAD_FILTER); ext gets its extents.</summary>
    Public Function IsTailoring(ByVal tr As Transaction, ByVal br As BlockReference, ByRef ext As Extents2d) As Boolean
        If br.ExtensionDictionary.IsNull Then Return False
        Dim dict As DBDictionary = tr.GetObject(br.ExtensionDictionary, OpenMode.ForRead)
        If Not dict.Contains("ACAD_FILTER") Then Return False
        ext = To2d(br.GeometricExtents)
        Return True
    End Function

    ''' <summary>The grade codes of the SHX rebar fonts and the letters they stand for.</summary>
    Private ReadOnly Grades As String()() = {New String() {"%%130", "A"}, New String() {"%%131", "B"}, New String() {"%%132", "C"}, New String() {"%%133", "D"}}

    ''' <summary>Text with the grade codes turned into their letters.</summary>
    Public Function Symbol(ByVal s As String) As String
        If s Is Nothing Then Return ""
        For Each g In Grades
            s = s.Replace(g(0), g(1))
        Next
        Return s
    End Function
    ''' <summary>The grade code a letter stands for; other text is kept.</summary>
    Public Function ToSymbol(ByVal jb As String) As String
        For Each g In Grades
            If String.Equals(jb, g(1), StringComparison.OrdinalIgnoreCase) Then Return g(0)
        Next
        Return jb
    End Function
    ''' <summary>The text as a plain key: grade codes as letters, full-width characters as ASCII, upper case.</summary>
    Public Function ToABC(ByVal s As String) As String
        Dim sb As New System.Text.StringBuilder
        For Each c In Symbol(s)
            sb.Append(If(AscW(c) >= &HFF01 AndAlso AscW(c) <= &HFF5E, ChrW(AscW(c) - &HFEE0), c))
        Next
        Return sb.ToString.Trim.ToUpper
    End Function
    ''' <summary>Compares texts with their runs of digits taken as numbers: "L2" before "L10".</summary>
    Public Function SortText(ByVal a As String, ByVal b As String) As Integer
        Dim pa = Regex.Split(a, "(\d+)"), pb = Regex.Split(b, "(\d+)")
        For i = 0 To Math.Min(pa.Length, pb.Length) - 1
            Dim c As Integer
            If i Mod 2 = 1 Then c = Decimal.Parse(pa(i)).CompareTo(Decimal.Parse(pb(i))) Else c = String.CompareOrdinal(pa(i), pb(i))
            If c <> 0 Then Return c
        Next
        Return pa.Length.CompareTo(pb.Length)
    End Function
    ''' <summary>Calls the named String method on s and joins an array result with ",".</summary>
    <System.Runtime.CompilerServices.Extension>
    Public Function WLM(ByVal s As String, ByVal method As String, ByVal ParamArray args As Object()) As String
        Dim r = CallByName(s, method, CallType.Method, args)
        If TypeOf r Is String() Then Return Join(DirectCast(r, String()), ",")
        Return CStr(r)
    End Function
    Public Function 空格() As String
        Return " "
    End Function

    ''' <summary>A bar's Cg_Jzb data: the kind, then code and value pairs.</summary>
    Public Function GetXData2(ByVal kind As Integer, ByVal pairs As Object()) As ResultBuffer
        Dim rb As New ResultBuffer(New TypedValue(1001, "Cg_Jzb"), New TypedValue(1070, kind))
        For i = 0 To pairs.Length - 2 Step 2
            rb.Add(New TypedValue(CInt(pairs(i)), pairs(i + 1)))
        Next
        Return rb
    End Function
    ''' <summary>The same as GetXData2 with the kind as the first argument.</summary>
    Public Function EditXData(ByVal ParamArray a As Object()) As ResultBuffer
        Return GetXData2(CInt(a(0)), a.Skip(1).ToArray)
    End Function
    ''' <summary>Each of the plug-in's application names alone, which removes their data when set.</summary>
    Public Function NullXData() As ResultBuffer
        Dim rb As New ResultBuffer
        For Each n In AppNames
            rb.Add(New TypedValue(1001, n))
        Next
        Return rb
    End Function
    ''' <summary>Registers the plug-in's application names in the active drawing.</summary>
    Public Sub Register_XData()
        Using tr = CAD_Transaction()
            Dim t As RegAppTable = tr.GetObject(CAD_Database.RegAppTableId, OpenMode.ForRead)
            For Each n In AppNames
                If Not t.Has(n) Then
                    t.UpgradeOpen()
                    Dim r As New RegAppTableRecord With {.Name = n}
                    t.Add(r)
                    tr.AddNewlyCreatedDBObject(r, True)
                End If
            Next
            tr.Commit()
        End Using
    End Sub

    ''' <summary>The folder Peach.dll is in.</summary>
    Public Function GetDLLPath() As String
        Return Path.GetDirectoryName(GetType(NetCadModule).Assembly.Location)
    End Function
    ''' <summary>Writes the exported drawing XML beside the plug-in.</summary>
    Public Sub WriteTuXing(ByVal xml As String)
        File.WriteAllText(Path.Combine(GetDLLPath(), "TuXing.xml"), xml, System.Text.Encoding.UTF8)
    End Sub

    ''' <summary>A byte count then the UTF-16 bytes.</summary>
    Public Sub WriteString(ByVal f As Stream, ByVal s As String)
        Dim b = System.Text.Encoding.Unicode.GetBytes(If(s, ""))
        f.Write(BitConverter.GetBytes(b.Length), 0, 4)
        f.Write(b, 0, b.Length)
    End Sub
    Public Function ReadString(ByVal f As Stream) As String
        Dim n(3) As Byte
        f.Read(n, 0, 4)
        Dim b(BitConverter.ToInt32(n, 0) - 1) As Byte
        f.Read(b, 0, b.Length)
        Return System.Text.Encoding.Unicode.GetString(b)
    End Function

    ''' <summary>The whole numbers in the text; Nothing when there is none or one is refused.</summary>
    Public Function GetUIntArray(ByVal s As String, ByVal refused As Func(Of Integer, Boolean)) As Integer()
        If s Is Nothing Then Return Nothing
        Dim v = Regex.Matches(s, "\d+").Cast(Of Match).Select(Function(m) CInt(m.Value)).ToArray
        If v.Length = 0 OrElse v.Any(refused) Then Return Nothing
        Return v
    End Function
    ''' <summary>Splits n into two halves, the larger first: 5 gives 3 and 2.</summary>
    Public Sub FenInteger(ByVal n As Integer, ByRef a As Integer, ByRef b As Integer)
        b = n \ 2
        a = n - b
    End Sub

    ''' <summary>
    ''' A new text at p of height h, running along dir (a vector, or a point taken as one) and turned
    ''' to read from left or from below; with a mode, p is the alignment point.
    ''' </summary>
    Public Function AddText(ByVal text As String, ByVal p As Point3d, ByVal h As Double, ByVal dir As Object, ByVal layer As String, ByVal color As Color, Optional ByVal mode As TextHorizontalMode = TextHorizontalMode.TextLeft) As DBText
        Dim v As Vector3d = If(TypeOf dir Is Point3d, CType(dir, Point3d) - Point3d.Origin, CType(dir, Vector3d))
        Dim a = Math.Atan2(v.Y, v.X)
        If a > Math.PI / 2 + 0.000001 OrElse a <= -Math.PI / 2 + 0.000001 Then a += Math.PI
        Dim t As New DBText With {.TextString = text, .Position = p, .Height = h, .Rotation = a, .Layer = layer, .Color = color}
        If mode <> TextHorizontalMode.TextLeft Then
            t.HorizontalMode = mode
            t.AlignmentPoint = p
        End If
        Return t
    End Function
    ''' <summary>
    ''' Bars over a width at a spacing, times the groups: a fraction of a space of at least the
    ''' rounding setting (My.Settings.Quantity) adds a bar.
    ''' </summary>
    Public Function GetQuantity(ByVal width As Double, ByVal jj As Integer, ByVal groups As Integer) As Integer
        If jj <= 0 Then Return 0
        Dim n = width / jj, whole = Math.Floor(n)
        If n - whole > 0 AndAlso n - whole >= My.Settings.Quantity Then whole += 1
        Return CInt(whole + 1) * Math.Max(groups, 1)
    End Function
    Public Function GetDbLineLength(ByVal l As Line) As Long
        Return CLng(Math.Round(l.Length))
    End Function
End Module
