Imports Peach

''' <summary>The property-grid settings classes: what they store through Settin, what they refuse, and the file they are saved to.</summary>
Public Class SettingsTests
    <Fact>
    Public Sub Settings_classes_store_normalise_and_refuse_through_Settin_and_are_saved()
        Cad.Start()
        Dim wall As New 墙设置 With {.PAI = 9, .BF = 40}
        ' PAI reads back 5 after being set to 9, yet the "排数" key under "墙水平筋" holds "9".
        Assert.Equal(5, wall.PAI)
        Assert.Equal("9", Settin("墙水平筋", "排数"))
        wall.TextHeight = New E_TextHeight(300, 20, 250)
        ' The stored text joins the three heights with "->", and the middle value 20 is stored as
        ' 200.
        Assert.Equal("300->200->250", Settin("其它设置", "字高"))
        Dim slab As New 板属性 With {.底筋取整 = 37, .起步距 = "jj/2"}
        Assert.Equal(30, slab.底筋取整)
        ' 起步距 is a formula over jj, so GetQibu(150) gives 150/2 = 75. 底筋取整 stores 30 for an input
        ' of 37.
        Assert.Equal(75, slab.GetQibu(150))
        Dim tool As New 工具设置 With {.原材长度 = 900}
        ' 原材长度 reads back 9000 for an input of 900, while 12000 is kept as given.
        Assert.Equal(9000, tool.原材长度)
        tool.原材长度 = 12000
        Assert.Equal(12000, tool.原材长度)
        Dim calc As New 计算设置 With {.BFC = 600, .WG = "35D"}
        ' BFC reads back 0 for an input of 600, and WG is lower-cased from "35D" to "35d".
        Assert.Equal(0, calc.BFC)
        Assert.Equal("35d", calc.WG)
        Dim frame As New FaBanSetting_2 With {.LWG = "大斜弯"}
        ' Setting RWG to "斜" throws ArgumentException and leaves RWG at "".
        Assert.Throws(Of ArgumentException)(Sub() frame.RWG = "斜")
        Assert.Equal("", frame.RWG)
        Call New FaBanSetting_3 With {.YanShen = 120}.ToString()

        ' Terminate saves every value set above, and a fresh sInstall reads the keys back by
        ' section.
        Call New ExtensionApp().Terminate()
        Dim saved As New sInstall(IO.Path.Combine(GetDLLPath(), "Peach.ini"))
        Assert.Equal("40", saved.Category("墙水平筋").GetValue(Of String)("端保护层", ""))
        Assert.Equal("30", saved.Category("板属性").GetValue(Of String)("底筋取整", ""))
        Assert.Equal("12000", saved.Category("工具").GetValue(Of String)("原材长度", ""))
        Assert.Equal("大斜弯", saved.Category("框图设置").GetValue(Of String)("左弯钩", ""))
        Assert.Equal("120", saved.Category("框图设置").GetValue(Of String)("延伸", ""))
    End Sub

    <Fact>
    Public Sub Slab_bar_sets_write_and_read_back_their_specs()
        Dim d As New WallDataSetD With {.Jin = "C10@200", .Len = "1500 2000 2500"}
        Dim e As New WallDataSetE With {.Jin = "C8@250"}
        Dim f As New IO.MemoryStream
        ' Both sets are written to one stream and must be read back in the same order, D then E.
        d.Write(f) : e.Write(f)
        f.Position = 0
        Dim d2 As New WallDataSetD, e2 As New WallDataSetE
        d2.Read(f) : e2.Read(f)
        ' Of the lengths "1500 2000 2500", the text shows only "+1500/2000". Setting Len to "50"
        ' leaves it "".
        Assert.Equal("D-D：C10@200，+1500/2000", d2.Text)
        Assert.Equal("E-E：C8@250", e2.Text)
        d.Len = "50"
        Assert.Equal("", d.Len)
    End Sub

    <Fact>
    Public Sub Formulas_take_names_and_refuse_bad_text()
        ' Eval takes the formula followed by name/value pairs. For example, 35·20 = 700, and
        ' (650−2·25)·2 = 1200.
        Assert.Equal(700.0, NumEval.Eval("35d", "d", 20))
        Assert.Equal(1200.0, NumEval.Eval("(座宽-2*保护层)*2", "座宽", 650, "保护层", 25))
        Dim s = "（1＋2）×3"
        ' Deformation rewrites full-width brackets, "＋" and "×" to ASCII in place. A dangling
        ' operator such as "3*" throws ArgumentException.
        NumEval.Deformation(s)
        Assert.Equal("(1+2)*3", s)
        Assert.Throws(Of ArgumentException)(Sub() NumEval.Deformation("3*"))
    End Sub

    <Fact>
    Public Sub Bar_specs_parse_and_print_their_counts_grades_diameters_and_spacing()
        ' "4C25/2C22@150" parses into counts 4 and 2, diameters 25 and 22, and spacing 150, and
        ' ToString prints the same text back.
        Dim v = SL2_JB2_ZJ2_JJ.Format("4C25/2C22@150").Value
        Assert.Equal({4, 25, 2, 22, 150}, {v.SL1, CInt(v.ZJ1), v.SL2, CInt(v.ZJ2), v.JJ})
        Assert.Equal("4C25/2C22@150", v.ToString)
        ' A lone "C25" is an error for SL2_JB2_ZJ2_JJ but reads back unchanged through Jb_Zj.
        Assert.True(New SL2_JB2_ZJ2_JJ("C25").isErr)
        Assert.Equal("C25", New Jb_Zj("C25").Text)
    End Sub
End Class
