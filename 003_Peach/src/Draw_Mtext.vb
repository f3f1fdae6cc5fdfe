Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Imports System.Text.RegularExpressions

''' <summary>A grip of a beam polyline: UI is its kind (0 vertex, 1-5 labels, 6 bar), Index the vertex or record, LF the data item.</summary>
Public Class LangGripA
    Inherits GripData
    Public UI, Index, LF As Integer
    Public Sub New(ByVal p As Point3d, ByVal ui As Integer, ByVal index As Integer, ByVal lf As Integer)
        GripPoint = p
        Me.UI = ui : Me.Index = index : Me.LF = lf
    End Sub
End Class

''' <summary>One row of a GJFENG table note: its line type, mark style, values and name.</summary>
Public Class Draw_Mtext
    Private ReadOnly Str, Style, Name As String
    Private ReadOnly L As List(Of String)
    Public Sub New(ByVal str As String, ByVal style As String, ByVal l As List(Of String), ByVal name As String)
        Me.Str = str : Me.Style = style : Me.L = l : Me.Name = name
    End Sub

    ''' <summary>Text at (x, y) of height h; mode 0 left, 1 centred, 2 right.</summary>
    Public Shared Sub DrawText(ByVal wd As WorldDraw, ByVal text As String, ByVal h As Double, ByVal x As Double, ByVal y As Double, ByVal mode As Integer)
        Using ts As New TextStyle With {.TextSize = h}
            Dim w = ts.ExtentsBox(text, False, False, wd).MaxPoint.X
            wd.Geometry.Text(New Point3d(x - w * mode / 2, y, 0), Vector3d.ZAxis, Vector3d.XAxis, text, True, ts)
        End Using
    End Sub

    ''' <summary>The row below y: name, style, line type, then each value 800 apart, at 400 high scaled by z.</summary>
    Public Sub Draw(ByVal wd As WorldDraw, ByVal x As Double, ByVal y As Double, ByVal z As Double)
        Dim ty = y - 450 * z
        DrawText(wd, Name, 300 * z, x, ty, 0)
        DrawText(wd, Style, 300 * z, x + 800 * z, ty, 0)
        DrawText(wd, Str.Replace("线型:", ""), 300 * z, x + 1600 * z, ty, 0)
        For i = 0 To L.Count - 1
            DrawText(wd, L(i).Replace("\P", "+"), 300 * z, x + (2400 + 800 * i) * z, ty, 0)
        Next
    End Sub

    ''' <summary>The row as fields: title (filled in later), style, line type, name, then the values.</summary>
    Public Function GJFdata() As String()
        Dim r As New List(Of String) From {"", Style, Str, Name}
        r.AddRange(L)
        Return r.ToArray
    End Function
End Class

''' <summary>A section size such as "300x600", taken out of the text.</summary>
Public Class Jiemian
    Public Text As String = ""
    Public Sub New(ByRef txt As String)
        Dim m = Regex.Match(txt, "\d+\s*[xX×*]\s*\d+")
        If m.Success Then Text = m.Value.Replace(" ", "") : txt = txt.Remove(m.Index, m.Length)
    End Sub
End Class

''' <summary>A stirrup such as "A8@100/200(2)"; with isD it is taken out of the text.</summary>
Public Class Gujing
    Public Text As String = ""
    Public Sub New(ByRef txt As String, ByVal isD As Boolean)
        Dim m = Regex.Match(txt, "[A-Z]\d+@\d+(/\d+)?(\(\d+\))?")
        If m.Success Then
            Text = m.Value
            If isD Then txt = txt.Remove(m.Index, m.Length)
        End If
    End Sub
End Class

''' <summary>The top (isB False) or bottom (isB True) bars of a "2C25;3C22" pair.</summary>
Public Class GjingP
    Public Text As String = ""
    Public Sub New(ByVal txt As String, ByVal isB As Boolean)
        Dim m = Regex.Match(txt, "(\d+[A-Z]\d+(?:\+\d+[A-Z]\d+)*)\s*;\s*(\d+[A-Z]\d+(?:\+\d+[A-Z]\d+)*)")
        If m.Success Then Text = m.Groups(If(isB, 2, 1)).Value
    End Sub
End Class

''' <summary>Stirrup data of a line tagged "ds" code 12: spec and leg count, edited in StirrupDialog.</summary>
Public Class GuJinDau
    Public Spec As String = ""
    Public Legs As Integer = 2
    Public Buff As ResultBuffer
    Public Sub New(ByVal rb As ResultBuffer)
        Dim a = rb.AsArray
        If a.Length > 2 Then Spec = CStr(a(2).Value)
        If a.Length > 3 Then Legs = CInt(a(3).Value)
    End Sub
    ''' <summary>Builds Buff from the fields; an empty spec leaves it Nothing.</summary>
    Public Sub Commit()
        Buff = If(Spec.Trim = "", Nothing, New ResultBuffer(New TypedValue(1001, "ds"), New TypedValue(1070, 12), New TypedValue(1000, Spec.Trim), New TypedValue(1070, Legs)))
    End Sub
    Public Function isNull() As Boolean
        Return Buff Is Nothing
    End Function
End Class
