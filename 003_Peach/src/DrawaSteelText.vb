' Draws selected single-line texts in a custom way and reads values out of tagged texts. WorldDraw
' checks the text's PENAME_A6 xdata; when its first data value is 12, DrawText draws a shortened
' string built by GetText and a rectangular frame around it, both turned to the text's rotation by
' Rotation. If that check, GetText or any exception fails, the normal text drawing is used.
' GJFdata and BJdata read texts tagged under other application names and return regex-extracted
' values, either added to a caller's dictionary or as a string.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Public Class DrawaSteelText
    Inherits Autodesk.AutoCAD.GraphicsInterface.DrawableOverrule
    '--------------------------------------
    Public Overrides Function WorldDraw(ByVal drawable As Autodesk.AutoCAD.GraphicsInterface.Drawable, ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean
        ' CType throws for anything other than DBText, and this line sits outside the Try below.
        Dim ltxt As DBText = CType(drawable, DBText)
        Dim l_rb As ResultBuffer = ltxt.GetXDataForApplication(PENAME_A6)
        If l_rb Is Nothing Then Return MyBase.WorldDraw(drawable, wd)

        Try
            Dim a_tvs() As TypedValue = l_rb.AsArray
            ' Index 1 is the first data value after the application-name entry; a short buffer or
            ' non-numeric value throws and falls through to default drawing.
            If a_tvs(1).Value = 12 Then
                ' False means GetText found nothing, so the entity is still drawn normally below.
                If DrawText(ltxt, wd) Then
                    Return True
                End If
            End If
        Catch
        End Try

        Return MyBase.WorldDraw(drawable, wd)
    End Function
    '-------------------------------------------
    Public Function DrawText(ByVal txt As DBText, ByVal wd As Autodesk.AutoCAD.GraphicsInterface.WorldDraw) As Boolean
        Dim strText As String = GetText(txt.TextString)
        If strText = "" Then Return False

        Using t As Transaction = CAD_Transaction
            ' The transaction is used only to open the text style read-only for its font files.
            Dim txtStyle As TextStyleTableRecord = CType(t.GetObject(txt.TextStyleId, OpenMode.ForRead), TextStyleTableRecord)

            Dim tstyle As New Autodesk.AutoCAD.GraphicsInterface.TextStyle()
            tstyle.TextSize = txt.Height
            tstyle.FileName = txtStyle.FileName
            tstyle.BigFontFileName = txtStyle.BigFontFileName

            ' vec is the width and height of the drawn string in this style and height.
            Dim ext As Extents2d = tstyle.ExtentsBox(strText, False, False, wd)
            Dim vec As Vector2d = ext.MaxPoint - ext.MinPoint
            Dim ftRotation = txt.Rotation
            Dim ftCo As Double = System.Math.Cos(ftRotation)
            Dim ftSi As Double = System.Math.Sin(ftRotation)
            Dim ptOS = txt.AlignmentPoint
            ' Left/baseline text has no meaningful alignment point, so its insertion point anchors
            ' the drawing.
            If txt.HorizontalMode = TextHorizontalMode.TextLeft AndAlso txt.VerticalMode = TextVerticalMode.TextBase Then ptOS = txt.Position

            ' x,Y is the lower-left and x1,y1 the upper-right corner in unrotated coordinates
            ' relative to the anchor; e.g. width 10 centered gives x = -5, x1 = 5.
            Dim x = 0.0, x1 = 0.0, Y = 0.0, y1 = 0.0
            x1 = vec.X
            y1 = vec.Y
            If txt.HorizontalMode = TextHorizontalMode.TextCenter Then
                x = x - vec.X / 2.0
                x1 = x1 - vec.X / 2.0
            End If
            If txt.HorizontalMode = TextHorizontalMode.TextRight Then
                x = x - vec.X
                x1 = x1 - vec.X
            End If

            If txt.VerticalMode = TextVerticalMode.TextVerticalMid Then
                Y = Y - vec.Y / 2.0
                y1 = y1 - vec.Y / 2.0
            End If
            If txt.VerticalMode = TextVerticalMode.TextTop Then
                Y = Y - vec.Y
                y1 = y1 - vec.Y
            End If

            Dim vect As New Vector3d(ftCo, ftSi, 0)
            ' The text starts at the rotated lower-left corner and runs along the text's rotation
            ' direction.
            wd.Geometry.Text(Rotation(New Point3d(x, Y, 0), ptOS, ftCo, ftSi), Vector3d.ZAxis, vect, strText, True,
tstyle)

            tstyle.Dispose()

            ' Fixed margins not scaled by text height: 30 left and right, 20 below, 80 above; vec
            ' (40,10) with left/baseline gives a frame from (-30,-20) to (70,90).
            x = x - 30.0
            Y = Y - 20.0

            x1 = x1 + 30
            y1 = y1 + 80

            Dim p0 = Rotation(New Point3d(x, Y, 0), ptOS, ftCo, ftSi)
            Dim p1 = Rotation(New Point3d(x, y1, 0), ptOS, ftCo, ftSi)
            Dim p2 = Rotation(New Point3d(x1, y1, 0), ptOS, ftCo, ftSi)
            Dim p3 = Rotation(New Point3d(x1, Y, 0), ptOS, ftCo, ftSi)
            ' Four world lines close the rectangle p0→p1→p2→p3→p0.
            wd.Geometry.WorldLine(p0, p1) : wd.Geometry.WorldLine(p1, p2)
            wd.Geometry.WorldLine(p2, p3) : wd.Geometry.WorldLine(p3, p0)
        End Using
        Return True
    End Function
    '------------------------------------------------------------
    Private Function Rotation(ByVal pt As Point3d, ByVal vp As Point3d, ByVal Co As Double, ByVal Si As Double) As  _
        Point3d

        ' Rotates pt about the origin by the angle whose cosine and sine are given, then shifts by
        ' vp; e.g. Co=0, Si=1, pt (2,0), vp (5,5) gives (5,7). Z is always 0.
        Dim x As Double = pt.X * (Co) - pt.Y * (Si) + vp.X
        Dim y As Double = pt.X * (Si) + pt.Y * (Co) + vp.Y

        Return New Point3d(x, y, 0)
    End Function
    '------------------------------------
    Private Function GetText(ByVal txt As String) As String
        Dim sa = ""
        ' Keeps the non-whitespace part before the bar in the first {…|…} group.
        If System.Text.RegularExpressions.Regex.IsMatch(txt, "{(\S+)\|(\S+)}") Then
            Dim LeaderMat4 As System.Text.RegularExpressions.Match
            LeaderMat4 = System.Text.RegularExpressions.Regex.Match(txt, "{(\S+)\|(\S+)}")
            sa = LeaderMat4.Groups("1").Value
        End If
        ' One fixed value of that group is discarded.
        If sa = "თხრილი" Then sa = ""
        ' Matches one of three listed characters followed by "23" and one digit; it is appended
        ' after "; " when the first part is present.
        Dim pattern = "[მან][2][3][0-9]"
        If System.Text.RegularExpressions.Regex.IsMatch(txt, pattern) Then
            Dim LeaderMat4 As System.Text.RegularExpressions.Match
            LeaderMat4 = System.Text.RegularExpressions.Regex.Match(txt, pattern)
            If sa <> "" Then sa += "; "
            sa += LeaderMat4.Value
        End If
        ' Empty when neither pattern yields text.
        Return sa
    End Function
    '---------------------------------------------------
    Public Shared Sub GJFdata(ByVal Text As DBText, ByVal OutArr As Dictionary(Of String, List(Of Object)))

        Dim arrGeoData As New List(Of Object)
        Dim l_rb As ResultBuffer = Text.GetXDataForApplication(PENAME_A3)
        ' Only texts whose first PENAME_A3 data value is 12 are collected.
        If l_rb?.Cast(Of Object)().ElementAtOrDefault(1).Value <> 12 Then Exit Sub
        Dim SpecPat = "(æ|р)á(è.|т.|т.æ|рź)é"
        Dim Masalebrsc = ""
        Dim Zomebi = ""

        Dim s = Text.TextString
        If System.Text.RegularExpressions.Regex.IsMatch(s, SpecPat) Then
            Dim mat As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(s, SpecPat)
            ' Group 1 becomes the dictionary key; without a match the key is empty.
            SpecPat = mat.Groups("1").Value
        Else
            SpecPat = ""
        End If
        If System.Text.RegularExpressions.Regex.IsMatch(s, Masalebrsc) Then
            Dim mat As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(s, Masalebrsc)
            Masalebrsc = mat.Value.ToUpper
            Dim OuterD = 0
            Dim InnerD = 0
            If System.Text.RegularExpressions.Regex.IsMatch(s, Zomebi) Then
                Dim mat2 As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(s, Zomebi)
                OuterD = Val(mat2.Groups("1").Value)
                InnerD = Val(mat2.Groups("2").Value)
                ' Val gives 0 for non-numeric text, so a missing size stops without adding
                ' anything.
                If OuterD = 0 Or InnerD = 0 Then Exit Sub
                Dim pfmt As String = "П-{0}д{1}({2}{3}{4})"

                ' Adds one pair: the formatted label built with OuterD, and InnerD.
                arrGeoData.Add(New Object() {String.Format(pfmt, 0, Masalebrsc, "x", OuterD, ""), InnerD})
                ' Entries with the same key are appended to one list.
                If OutArr.ContainsKey(SpecPat) Then
                    OutArr(SpecPat).AddRange(arrGeoData)
                Else
                    OutArr.Add(SpecPat, arrGeoData)
                End If
            End If
        End If
    End Sub
    '*******************************************************************************************
    Public Shared Function BJdata(ByVal Text As DBText, ByRef len As Integer) As String
        Dim arrGeoData As New List(Of Object)
        Dim l_rb As ResultBuffer = Text.GetXDataForApplication(PENAME_A4)
        ' Only texts whose first PENAME_A4 data value is 12 are read.
        If l_rb?.Cast(Of Object)().ElementAtOrDefault(1).Value <> 12 Then Return ""
        Dim SpecPat = ""
        Dim Masalebrsc = ""
        Dim Zomebi = ""

        Dim s = Text.TextString
        If System.Text.RegularExpressions.Regex.IsMatch(s, SpecPat) Then
            Dim mat As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(s, SpecPat)
            SpecPat = mat.Groups("1").Value
        Else
            SpecPat = ""
        End If
        If System.Text.RegularExpressions.Regex.IsMatch(s, Masalebrsc) Then
            Dim mat As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(s, Masalebrsc)
            Masalebrsc = mat.Value.ToUpper
        Else
            Return ""
        End If
        Dim InnerD = 0
        If System.Text.RegularExpressions.Regex.IsMatch(s, Zomebi) Then
            Dim mat2 As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(s, Zomebi)
            ' len is ByRef, so the caller sees it even when "" is returned afterwards.
            len = Val(mat2.Groups("1").Value) : InnerD = Val(mat2.Groups("2").Value)
        Else
            Return ""
        End If
        If len = 0 Or InnerD = 0 Then Return ""
        ' For example, an uppercased match "AB" and len 12 give "AB- 12".
        Return Masalebrsc & "- " & len
    End Function
End Class
