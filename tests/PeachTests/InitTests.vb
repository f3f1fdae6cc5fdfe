Imports AutoCAD

Public Class InitTests
    <Fact>
    Public Sub Initialize_builds_the_menu_and_registers_the_overrules()
        Cad.Start()
        Dim app As Object = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
        ' The application is late bound through Object. The last menu on the bar is the plug-in's,
        ' and its first item runs the LineToRotatedBlock macro.
        Dim menu = app.MenuBar.Item(app.MenuBar.Count - 1)
        Assert.Equal("Peach", menu.Name)
        Assert.Equal("^C^C_LineToRotatedBlock ", menu.Item(0).Macro)
        ' The beam overrule draws the labels of a polyline with the plug-in's data.
        Dim pl = Cad.Add(New Polyline())
        pl.AddVertexAt(0, New Point2d(0, 0), 0, 0, 0)
        pl.AddVertexAt(1, New Point2d(1000, 0), 0, 400, 400)
        pl.AddVertexAt(2, New Point2d(5000, 0), 0, 0, 0)
        Dim d As New Peach.LangPolyline.LData(1)
        d.ItemTC(0) = "KL1"
        pl.XData = d.GetXData
        ' LastRegen holds one string for each primitive the regeneration drew. A label drawn from
        ' ItemTC(0) appears quoted as text.
        Host.Document.Editor.Regen()
        Assert.Contains(Host.Document.Editor.LastRegen, Function(s) s.Contains("""KL1"""))
    End Sub

    <Fact>
    Public Sub Terminate_saves_the_settings_and_they_read_back()
        Cad.Start()
        ' Settin is indexed by section and key, and Terminate then writes it to Peach.ini beside
        ' the DLL.
        Peach.NewModule.Settin("工具", "编号") = "KL9"
        Call New Peach.ExtensionApp().Terminate()
        Dim file = IO.Path.Combine(Peach.GetDLLPath(), "Peach.ini")
        ' A fresh sInstall reads the file from disk, so the value must have been saved, not just
        ' held in memory.
        Dim again As New Peach.sInstall(file)
        Assert.Equal("KL9", again.Category("工具").GetValue(Of String)("编号", ""))
    End Sub
End Class
