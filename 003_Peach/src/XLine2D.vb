Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

''' <summary>A plane segment with a width; tolerances of angles are in degrees.</summary>
Public Class XLine2D
    Public X1, Y1, X2, Y2, Width As Double

    Public Sub New(ByVal sp As Point2d, ByVal ep As Point2d)
        X1 = sp.X : Y1 = sp.Y : X2 = ep.X : Y2 = ep.Y
    End Sub
    Public Sub New(ByVal sp As Point3d, ByVal ep As Point3d)
        Me.New(New Point2d(sp.X, sp.Y), New Point2d(ep.X, ep.Y))
    End Sub

    Public ReadOnly Property StartPoint As Point2d
        Get
            Return New Point2d(X1, Y1)
        End Get
    End Property
    Public ReadOnly Property EndPoint As Point2d
        Get
            Return New Point2d(X2, Y2)
        End Get
    End Property
    Public ReadOnly Property Middle As Point2d
        Get
            Return New Point2d((X1 + X2) / 2, (Y1 + Y2) / 2)
        End Get
    End Property
    Public ReadOnly Property Length As Double
        Get
            Return StartPoint.GetDistanceTo(EndPoint)
        End Get
    End Property
    ''' <summary>Direction from the start, 0 to 2π.</summary>
    Public ReadOnly Property Angle As Double
        Get
            Return StartPoint.GetVectorTo(EndPoint).Angle
        End Get
    End Property

    ''' <summary>The segment turned about its start until it runs along +X.</summary>
    Public Function Positive() As XLine2D
        Return New XLine2D(StartPoint, New Point2d(X1 + Length, Y1)) With {.Width = Width}
    End Function
    ''' <summary>A point turned about the start as Positive turns the segment.</summary>
    Public Function Positive(ByVal p As Point2d) As Point2d
        Return Rotation(p, StartPoint, -Math.Sin(Angle), Math.Cos(Angle))
    End Function
    ''' <summary>The foot of the perpendicular from p on the segment's line.</summary>
    Public Function GetClosestPointTo(ByVal p As Point2d) As Point2d
        Dim d = StartPoint.GetVectorTo(EndPoint)
        If d.Length = 0 Then Return StartPoint
        Return StartPoint + d * (StartPoint.GetVectorTo(p).DotProduct(d) / d.DotProduct(d))
    End Function
    ''' <summary>Distance from p to the segment's line.</summary>
    Public Function GetDistanceTo(ByVal p As Point2d) As Double
        Return p.GetDistanceTo(GetClosestPointTo(p))
    End Function
    Public Function GetDistanceTo(ByVal p As Point3d) As Double
        Return GetDistanceTo(New Point2d(p.X, p.Y))
    End Function
    Private Function Between(ByVal other As XLine2D) As Double
        Dim a = Math.Abs(Angle - other.Angle) Mod Math.PI
        Return Math.Min(a, Math.PI - a) * 180 / Math.PI
    End Function
    Public Function IsParallelTo(ByVal other As XLine2D, ByVal tol As Double) As Boolean
        Return Between(other) <= tol
    End Function
    Public Function IsPerpendicularTo(ByVal other As XLine2D, ByVal tol As Double) As Boolean
        Return Math.Abs(Between(other) - 90) <= tol
    End Function
    ''' <summary>Whether p lies within tol of the segment, its ends included.</summary>
    Public Function IsOn(ByVal p As Point2d, ByVal tol As Double) As Boolean
        Dim f = GetClosestPointTo(p), t = tol + 0.000001
        Return p.GetDistanceTo(f) <= t AndAlso f.GetDistanceTo(StartPoint) <= Length + t AndAlso f.GetDistanceTo(EndPoint) <= Length + t
    End Function
End Class

''' <summary>A segment given by its end coordinates, with points as {x, y} arrays.</summary>
Public Class X_LineD
    Public X1, Y1, X2, Y2 As Double

    Public Sub New(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        Me.X1 = x1 : Me.Y1 = y1 : Me.X2 = x2 : Me.Y2 = y2
    End Sub
    ''' <summary>From two points, each a Point3d, a Point2d or an {x, y} array.</summary>
    Public Sub New(ByVal sp As Object, ByVal ep As Object)
        Dim a = XY(sp), b = XY(ep)
        X1 = a(0) : Y1 = a(1) : X2 = b(0) : Y2 = b(1)
    End Sub
    Public Sub New(ByVal l As Line)
        Me.New(l.StartPoint, l.EndPoint)
    End Sub
    Private Shared Function XY(ByVal p As Object) As Double()
        If TypeOf p Is Point3d Then Return {CType(p, Point3d).X, CType(p, Point3d).Y}
        If TypeOf p Is Point2d Then Return {CType(p, Point2d).X, CType(p, Point2d).Y}
        Return {CDbl(p(0)), CDbl(p(1))}
    End Function

    Public ReadOnly Property SPoint As Double()
        Get
            Return {X1, Y1}
        End Get
    End Property
    Public ReadOnly Property EPoint As Double()
        Get
            Return {X2, Y2}
        End Get
    End Property
    Public ReadOnly Property Middle As Double()
        Get
            Return {(X1 + X2) / 2, (Y1 + Y2) / 2}
        End Get
    End Property
    Public ReadOnly Property Length As Double
        Get
            Return Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
        End Get
    End Property
    Public ReadOnly Property Angle As Double
        Get
            Return New Vector2d(X2 - X1, Y2 - Y1).Angle
        End Get
    End Property

    ''' <summary>The segment turned about pa by minus the angle of sine ks and cosine kc.</summary>
    Public Function Clockwise(ByVal pa As Double(), ByVal ks As Double, ByVal kc As Double) As X_LineD
        Return New X_LineD(NetCadModule.Rotation(SPoint, pa, -ks, kc), NetCadModule.Rotation(EPoint, pa, -ks, kc))
    End Function
    ''' <summary>Where the two lines (not segments) cross; Nothing when parallel.</summary>
    Public Function IntersectPt(ByVal o As X_LineD) As Double()
        Dim dx1 = X2 - X1, dy1 = Y2 - Y1, dx2 = o.X2 - o.X1, dy2 = o.Y2 - o.Y1
        Dim d = dx1 * dy2 - dy1 * dx2
        If Math.Abs(d) < 0.000000001 Then Return Nothing
        Dim t = ((o.X1 - X1) * dy2 - (o.Y1 - Y1) * dx2) / d
        Return {X1 + dx1 * t, Y1 + dy1 * t}
    End Function
    ''' <summary>Moves the start d along the segment (back beyond it when d is negative).</summary>
    Public Sub Extension(ByVal d As Double)
        Dim l = Length
        If l = 0 Then Return
        X1 += (X2 - X1) * d / l : Y1 += (Y2 - Y1) * d / l
    End Sub
    ''' <summary>
    ''' The direction to write along, pointing right or straight up; i becomes -1 when that is
    ''' against the segment, 1 otherwise.
    ''' </summary>
    Public Function GetVec(ByRef i As Integer) As Vector3d
        Dim v As New Vector3d(X2 - X1, Y2 - Y1, 0)
        i = 1
        If v.X < 0 OrElse (v.X = 0 AndAlso v.Y < 0) Then
            v = -v
            i = -1
        End If
        Return v
    End Function
    ''' <summary>The segment turned a quarter turn anticlockwise about its start.</summary>
    Public Function Rotation() As X_LineD
        Return New X_LineD(X1, Y1, X1 - (Y2 - Y1), Y1 + (X2 - X1))
    End Function
End Class

''' <summary>Plane rotation of points.</summary>
Public Class Geometry
    ''' <summary>Turns p about base by the angle whose sine and cosine are given.</summary>
    Public Shared Function Rotation(ByVal p As Point2d, ByVal base As Point2d, ByVal sin As Double, ByVal cos As Double) As Point2d
        Return NetCadModule.Rotation(p, base, sin, cos)
    End Function
End Class
