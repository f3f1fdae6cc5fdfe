' Two AutoCAD overrules: one redraws tagged MText as a ruled table of rating entries parsed from
' its text, and one turns copies of tagged block references into static blocks. EMtext.WorldDraw
' acts only on MText whose GJFENG XData has 13 as its second value. FxText splits the text at
' carriage returns, keeps a first line that is not a data line as the title, and turns each data
' line into a Draw_Mtext that draws one table row. GJFdata runs the same line parsing through
' FxText2 but collects string arrays into a caller's list instead of drawing.
' BlockReference_ObjectRule hooks DeepClone and converts copies of references whose EWDSM50 XData
' has 2 as its second value, unless Ctrl is held.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports clp = Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.GraphicsInterface
Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD
Imports System.Math


Public Class EMtext
    Inherits DrawableOverrule
    ''' <summary>
    ''' Draws a dashed horizontal line at height Y, starting at X1 and covering length L. Each dash
    ''' is 100*Z long with a 100*Z gap, and the line is drawn at Z = 0.
    ''' </summary>
    Private Sub WorldLine(ByVal wd As WorldDraw, ByVal X1 As Double, ByVal L As Double, ByVal Y As Double, ByVal Z As Double)
        Dim Xmax As Double = X1
        While L > 0.0
            wd.Geometry.WorldLine(
                            New Point3d(X1, Y, 0),
                            New Point3d(X1 + 100.0 * Z, Y, 0)
                            )
            ' With Z = 1 and L = 4500, the loop runs 23 times, so the last dash ends exactly 4500
            ' past the start.
            X1 += 200.0 * Z
            L -= 200.0 * Z
        End While

    End Sub

    Public Overrides Function WorldDraw(ByVal drawable As Drawable, ByVal wd As WorldDraw) As Boolean
        Dim mtext1 As MText = DirectCast(drawable, MText)
        Dim data = mtext1.GetXDataForApplication("GJFENG")
        ' MText without the GJFENG XData is drawn normally.
        If data Is Nothing Then Return MyBase.WorldDraw(drawable, wd)

        If data.Cast(Of Object).ElementAtOrDefault(1).Value = 13 Then
            Dim N As String = ""
            Dim t1 = mtext1.Text
            If t1.Trim = "" Then Return MyBase.WorldDraw(drawable, wd)
            Dim Mls = FxText(t1, N)
            If Mls.Count = 0 Then Return MyBase.WorldDraw(drawable, wd)
            Dim x0 As Double = mtext1.Location.X
            Dim y0 As Double = mtext1.Location.Y
            ' Every dimension is scaled by TextHeight/400, so the layout below is written for a
            ' text height of 400.
            Dim z As Double = mtext1.TextHeight / 400.0
            Dim x1 As Double = x0 - 400.0 * z
            Dim L As Double = 4500.0 * z

            ' A named table draws its title and moves the first rule 500*z down. Without a title,
            ' a fixed-size placeholder is drawn at the insertion point instead.
            If Not N = "" Then
                Draw_Mtext.DrawText(wd, N, 400.0 * z, x0, y0 - 450.0 * z, 0)
                y0 -= 500.0 * z
            Else
                Draw_Mtext.DrawText(wd, "未命名", 100.0, x0, y0, 2)
            End If
            WorldLine(wd, x1, L, y0, z)
            ' Each row is drawn below the current rule, and then the next rule is drawn 600*z
            ' lower.
            For Each m In Mls
                m.Draw(wd, x0, y0, z)
                y0 -= 600.0 * z
                WorldLine(wd, x1, L, y0, z)
            Next
            ' Returning True without calling the base suppresses AutoCAD's own rendering of the
            ' MText text.
            Return True
        Else
            Return MyBase.WorldDraw(drawable, wd)
        End If


    End Function


    Friend Shared Function FxText(ByVal txt As String, ByRef N As String) As List(Of Draw_Mtext)
        Dim MtextArr As String() = txt.Split(Chr(13))
        Dim Ls As New List(Of Draw_Mtext)
        Dim Flf = True
        For Each t In MtextArr
            ' `And` does not short-circuit, so every line is still parsed into Ls. Only the first
            ' line can become the title, and only when it is not a data line.
            If Not FxText(t, Ls) And Flf Then
                N = t.Trim
            End If
            Flf = False
        Next
        Return Ls
    End Function


    Friend Shared Function FxText(ByVal txt As String, ByRef Ls As List(Of Draw_Mtext)) As Boolean
        Dim Str As String = "", Style As String = "", SStyle As String
        Dim L As New List(Of String)
        Dim name As String = ""
        ' An optional XMIN=digits tag supplies the row name. The whole first XMIN token is then
        ' removed so its digits are not read as values below.
        If Regex.IsMatch(txt, "(XMIN=)(\d+)") Then
            Dim ma = Regex.Match(txt, "(XMIN=)(\d+)")
            name = ma.Groups("2").Value.ToUpper
            Dim Re As New Regex("XMIN=\S+", RegexOptions.IgnoreCase)
            txt = Re.Replace(txt, "", 1)
        End If
        SStyle = "(标注:(评级|评分))"
        ' A line that lacks 标注:评级 or 标注:评分 is not a data line. After removing the 标注: prefix,
        ' Style is 评级 or 评分.
        If Regex.IsMatch(txt, SStyle, RegexOptions.IgnoreCase) Then
            Dim ma = Regex.Match(txt, SStyle, RegexOptions.IgnoreCase)
            Style = ma.Value.ToUpper
            Style = Style.Replace("标注:", "")
            Style = Style.Replace("总体", "")
            Style = Style.Replace("类别", "")
            Style = Style.Replace("类", "")
            Dim Re As New Regex(SStyle, RegexOptions.IgnoreCase)
            txt = Re.Replace(txt, "", 1)
        Else
            Return False
        End If
        ' When a line type is matched, Str keeps its 线型: prefix in upper case, for example 线型:A.
        ' Otherwise Str defaults to BYLAY.
        SStyle = "(线型:(BYLAY|BYBLOCK|\S+))"
        If Regex.IsMatch(txt, SStyle, RegexOptions.IgnoreCase) Then
            Dim ma = Regex.Match(txt, SStyle, RegexOptions.IgnoreCase)
            Str = ma.Value.ToUpper
            Dim Re As New Regex(SStyle, RegexOptions.IgnoreCase)
            txt = Re.Replace(txt, "", 1)
        Else
            Str = "BYLAY"
        End If
        ' Each run of digits joined by + becomes one value, with + turned into MText paragraph
        ' breaks. For example, "10+20 30" yields "10\P20" and "30". Each run is removed after it
        ' is read, so the loop ends.
        While Regex.IsMatch(txt, "(\d+)(\+\d+)*")
            Dim ma = Regex.Match(txt, "(\d+)(\+\d+)*")
            Dim Style1 As String = ma.Value
            Style1 = Style1.Replace("+", "\P")
            L.Add(Style1)
            Dim Re1 As New Regex("(\d+)(\+\d+)*")
            txt = Re1.Replace(txt, "", 1)
        End While
        ' A line with a style but no numbers is rejected and adds nothing.
        If L.Count = 0 Then Return False
        Ls.Add(New Draw_Mtext(Str, Style, L, name))
        Return True
    End Function


    Friend Shared Sub GJFdata(ByVal Text As MText, ByVal OutArr As List(Of Object()))
        Dim MtextArr As String() = Text.Text.Split(Chr(13))
        Dim Ls As New List(Of String())
        Dim N As String = ""
        ' Only MText carrying the GJFENG tag value 13 is exported.
        If Text.GetXDataForApplication("GJFENG")?.Cast(Of Object).ElementAtOrDefault(1).Value <> 13 Then Exit Sub
        N = ""
        Dim Lm As New List(Of Draw_Mtext)
        Dim Flf = True
        For Each t In MtextArr
            If Not FxText2(t, Ls) And Flf Then
                N = t.Trim
            End If
            Flf = False
        Next
        If Ls.Count = 0 Then Exit Sub
        If N <> "" Then
            ' A parenthesised code of one to five digits or capital letters in the title sets R. A
            ' code that Val cannot read as a number still gives R = 1.
            Dim N2 As String = "\(+([0-9A-Z]{1,5})\)+"
            Dim I1, I2 As Integer
            If Regex.IsMatch(N, N2) Then
                Dim MM = Regex.Match(N, N2)
                Dim R As Integer = Math.Max(1, Val(MM.Groups("1").Value))
                Dim D As Integer = 1
                If MM.Groups("2").Value <> "" Then D = Math.Max(1, Val(MM.Groups("2").Value))
                For I = 0 To Ls.Count - 1
                    Dim ls1 = Ls(I)
                    I1 = Val(ls1(4))
                    If ls1(1) = "总护栏长度" Or ls1(1) = "总检测井长度" Then
                        I1 *= D
                    End If
                    ' Element 4 of each row is replaced by its integer value. When R > 1, a
                    ' superscript is added, so "15" with title "A(2)" becomes "15\^2".
                    ls1(4) = I1 & If(R > 1, "\^" & R, "")
                    Ls(I) = ls1
                Next
            End If
            ' The title is cut after its first "(" and any "#1" is removed. The result is written
            ' into the first row's element 0.
            I2 = InStr(N, "(")
            If I2 > 0 Then
                N = Strings.Mid(N, 1, I2).Replace("#1", "")
            End If

            Ls(0)(0) = N
        End If
        OutArr.Add({N, Ls})

    End Sub
    Private Shared Function FxText2(ByVal txt As String, ByRef Ls As List(Of String())) As Boolean
        Dim Str As String = "", Style As String = "", SStyle As String, m3 As Draw_Mtext
        Dim L As New List(Of String)
        Dim name As String = ""
        If Regex.IsMatch(txt, "(XMIN=)(\d+)") Then
            Dim ma = Regex.Match(txt, "(XMIN=)(\d+)")
            name = ma.Groups("2").Value.ToUpper
            Dim Re As New Regex("XMIN=\S+", RegexOptions.IgnoreCase)
            txt = Re.Replace(txt, "", 1)
        End If
        SStyle = "(标注:(评级|评分))"
        If Regex.IsMatch(txt, SStyle, RegexOptions.IgnoreCase) Then
            Dim ma = Regex.Match(txt, SStyle, RegexOptions.IgnoreCase)
            ' Unlike FxText, Style here keeps its 标注: prefix.
            Style = ma.Value.ToUpper
            Dim Re As New Regex(SStyle, RegexOptions.IgnoreCase)
            txt = Re.Replace(txt, "", 1)
        Else
            Return False
        End If
        SStyle = "(线型:(BYLAY|BYBLOCK|\S+))"
        If Regex.IsMatch(txt, SStyle, RegexOptions.IgnoreCase) Then
            Dim ma = Regex.Match(txt, SStyle, RegexOptions.IgnoreCase)
            Str = ma.Value.ToUpper
            Dim Re As New Regex(SStyle, RegexOptions.IgnoreCase)
            txt = Re.Replace(txt, "", 1)
        Else
            Str = "BYLAY"
        End If
        While Regex.IsMatch(txt, "(\d+)(\+\d+)*")
            Dim ma = Regex.Match(txt, "(\d+)(\+\d+)*")
            Dim Style1 As String = ma.Value
            Style1 = Style1.Replace("+", "\P")
            L.Add(Style1)
            Dim Re1 As New Regex("(\d+)(\+\d+)*")
            txt = Re1.Replace(txt, "", 1)
        End While
        ' Line types A–D with two values, and E with one value, are padded by repeating the first
        ' value.
        If (Str = "线型:A" Or Str = "线型:B" Or Str = "线型:C" Or Str = "线型:D") And L.Count = 2 Then
            L.Add(L(0))
        ElseIf Str = "线型:E" And L.Count = 1 Then
            L.Add(L(0))
        End If
        If L.Count = 0 Then Return False
        m3 = New Draw_Mtext(Str, Style, L, name)
        Ls.Add(m3.GJFdata)
        Return True
    End Function

End Class

'建立一个 BlockReference 的 overrule 对象
Public Class BlockReference_ObjectRule
    Inherits ObjectOverrule

    Private Declare Function GetAsyncKeyState Lib "user32" (ByVal vKey As Integer) As Integer
    ''' <summary>
    ''' The Ctrl check runs before anything else, so holding Ctrl lets a normal copy through
    ''' unchanged.
    ''' </summary>
    Public Overrides Function DeepClone(ByVal dbObject As DBObject, ByVal ownerObject As DBObject, ByVal idMap As IdMapping, ByVal isPrimary As Boolean) As DBObject
        Dim Ret1 As Integer
        ' 17 is the Windows virtual-key code for Ctrl. The mask tests both the key-down bit and
        ' the pressed-since-last-call bit.
        Ret1 = GetAsyncKeyState(17)
        If (Ret1 And &H8001) > 0 Then
            Return MyBase.DeepClone(dbObject, ownerObject, idMap, isPrimary)
        End If
        Dim rb = dbObject.GetXDataForApplication("EWDSM50")
        ' Only objects tagged EWDSM50 with value 2 receive the conversion below.
        If rb Is Nothing OrElse rb.Cast(Of Object).ElementAtOrDefault(1).Value <> 2 Then Return MyBase.DeepClone(dbObject, ownerObject, idMap, isPrimary)

        ' The base clone is made first, so the converted object is the copy and the source stays
        ' as it was.
        Dim Neb As DBObject = MyBase.DeepClone(dbObject, ownerObject, idMap, isPrimary)
        Dim br As BlockReference = Neb
        '以上代码设置自身，之后是块处理的过程
        Dim curDb As Database = br.Database
        Using TR As Transaction = curDb.TransactionManager.StartTransaction()
            TR.GetObject(curDb.CurrentSpaceId, OpenMode.ForWrite)
            ' The current space is opened for write inside the transaction before the cloned
            ' reference is converted to a static block.
            br.ConvertToStaticBlock()
            TR.Commit()
        End Using

        Return Neb
    End Function

End Class
