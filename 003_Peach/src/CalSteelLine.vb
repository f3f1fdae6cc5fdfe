Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Text.RegularExpressions

''' <summary>
''' Bar outlines: a bar line with its hooks and laps. A hook is a point in drawing units (or bar
''' diameters, as GetDanPot gives it): X a straight run beyond the bar end, Y a leg across the bar,
''' Z a leg back along it.
''' </summary>
Public Module CalSteelLine
    ''' <summary>A bar line's ends, unit direction N, length, and writing direction VP with its side K (1 or -1).</summary>
    Public Class Data
        Public SP, EP, VP As Point2d
        Public N As Vector2d
        Public K As Integer
        Public LEN As Double
        Public Sub New(ByVal l As Line)
            Me.New(New X_LineD(l))
        End Sub
        Public Sub New(ByVal l As X_LineD)
            SP = New Point2d(l.X1, l.Y1) : EP = New Point2d(l.X2, l.Y2)
            LEN = l.Length
            N = If(LEN = 0, New Vector2d(1, 0), SP.GetVectorTo(EP) / LEN)
            Dim v = l.GetVec(K)
            VP = New Point2d(v.X, v.Y)
        End Sub
    End Class

    ''' <summary>The shapes offered for hooks, in bar diameters.</summary>
    Private ReadOnly Hooks As New Dictionary(Of String, Point3d) From {
        {"大半圆", New Point3d(0, 4, 3)}, {"小半圆", New Point3d(0, 3, 3)}, {"大斜弯", New Point3d(7, 7, 0)}, {"小斜弯", New Point3d(5, 5, 0)}}

    ''' <summary>
    ''' The hook a text names: one of the shapes offered, or "X-Y[-Z]" in bar diameters; "" is no
    ''' hook. Anything else is refused with an ArgumentException.
    ''' </summary>
    Public Function GetDanPot(ByVal s As String) As Point3d
        s = If(s, "").Trim
        If s = "" Then Return Point3d.Origin
        If Hooks.ContainsKey(s) Then Return Hooks(s)
        Dim m = Regex.Match(s, "^(\d+(?:\.\d+)?)-(\d+(?:\.\d+)?)(?:-(\d+(?:\.\d+)?))?$")
        If Not m.Success Then Throw New ArgumentException("弯钩：" & s)
        Return New Point3d(Val(m.Groups(1).Value), Val(m.Groups(2).Value), Val(m.Groups(3).Value))
    End Function
    ''' <summary>The bar diameter of a spec such as "C20@200": the number after the grade letter.</summary>
    Public Function GetZJ(ByVal spec As String) As Double
        Dim m = Regex.Match(Symbol(If(spec, "")), "[A-Za-z](\d+(?:\.\d+)?)")
        Return If(m.Success, Val(m.Groups(1).Value), 0)
    End Function
    ''' <summary>A hook (a point, or a text for GetDanPot) in drawing units for a bar of diameter zj.</summary>
    Private Function HookPoint(ByVal hook As Object, ByVal zj As Double) As Point3d
        If TypeOf hook Is Point3d Then Return CType(hook, Point3d)
        Dim p = GetDanPot(CStr(hook))
        Return New Point3d(p.X * zj, p.Y * zj, p.Z * zj)
    End Function
    ''' <summary>How much of the hook's length its bends take, in bar diameters.</summary>
    Public Function YanShen(ByVal p As Point3d) As Double
        If p.X = 0 Then Return If(p.Z > 0, 4, 2)
        Return If(p.Z > 0, 1, 0.5)
    End Function
    ''' <summary>The cut length a hook adds to a bar of diameter zj.</summary>
    Public Function HookLen(ByVal hook As Object, ByVal zj As Double) As Integer
        Dim p = HookPoint(hook, zj)
        If p.Y = 0 Then Return 0
        Return CInt(Math.Sqrt(p.X ^ 2 + p.Y ^ 2) + Math.Abs(p.Z) - YanShen(p) * zj)
    End Function

    ''' <summary>
    ''' The bar as a 35 wide polyline: the start hook (lg) when show(0), the bar, the end hook (rg)
    ''' when show(1). Hooks bend to the bar's K side.
    ''' </summary>
    Public Function GetPolyline(ByVal d As Data, ByVal lg As Point3d, ByVal rg As Point3d, ByVal show As Boolean()) As Polyline
        Dim pl As New Polyline
        Dim side = R90(d.N) * d.K
        If show(0) AndAlso lg.Y <> 0 Then
            Dim p = d.SP - d.N * lg.X + side * lg.Y
            If lg.Z <> 0 Then pl.AddVertexAt(pl.NumberOfVertices, p + d.N * lg.Z, 0, 35, 35)
            pl.AddVertexAt(pl.NumberOfVertices, p, 0, 35, 35)
        End If
        pl.AddVertexAt(pl.NumberOfVertices, d.SP, 0, 35, 35)
        pl.AddVertexAt(pl.NumberOfVertices, d.EP, 0, 35, 35)
        If show(1) AndAlso rg.Y <> 0 Then
            Dim p = d.EP + d.N * rg.X + side * rg.Y
            pl.AddVertexAt(pl.NumberOfVertices, p, 0, 35, 35)
            If rg.Z <> 0 Then pl.AddVertexAt(pl.NumberOfVertices, p - d.N * rg.Z, 0, 35, 35)
        End If
        Return pl
    End Function
    ''' <summary>A bar drawn from its data (kind 11): the spec at 2 gives the diameter, 5 and 6 the hooks.</summary>
    Public Function GetPolyline(ByVal d As Data, ByVal arr As TypedValue(), ByVal show As Boolean()) As Polyline
        Dim zj = GetZJ(CStr(arr(2).Value))
        Return GetPolyline(d, HookPoint(arr(5).Value, zj), HookPoint(arr(6).Value, zj), show)
    End Function
    ''' <summary>
    ''' The mark of a lap at (x, y): a 100 wide band of the lap length (cp.Z) centred there beside
    ''' the bar, or a 150 wide cross mark where the lap length is 0.
    ''' </summary>
    Public Function GetPolyline(ByVal d As Data, ByVal x As Double, ByVal y As Double, ByVal cp As Point3d) As Polyline()
        Dim p As New Point2d(x, y)
        Dim side = R90(d.N) * (50 * d.K)
        Dim pl As New Polyline
        If cp.Z = 0 Then
            pl.AddVertexAt(0, p - side, 0, 150, 150)
            pl.AddVertexAt(1, p + side, 0, 150, 150)
        Else
            pl.AddVertexAt(0, p + side - d.N * (cp.Z / 2), 0, 100, 100)
            pl.AddVertexAt(1, p + side + d.N * (cp.Z / 2), 0, 100, 100)
        End If
        Return {pl}
    End Function
End Module
