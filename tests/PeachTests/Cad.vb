Imports System.Windows.Forms
Imports AutoCAD

''' <summary>
''' The plug-in loaded once as the host loads it (Initialize called), a new drawing and replies for
''' each test, entities added with extended data, and the answer given to the windows a command opens.
''' </summary>
Public Module Cad
    Private Loaded As Boolean
    Private Answer As Action(Of Form)
    Private Clock As Timer
    ''' <summary>The titles of the windows opened since Start.</summary>
    Public ReadOnly Windows As New List(Of String)

    ''' <summary>A new empty drawing, the replies queued; windows are cancelled unless OnWindow says otherwise.</summary>
    Public Sub Start(ParamArray replies As Object())
        ' As on the Chinese systems the plug-in is made for (its Chr codes need code page 936).
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("zh-CN")
        If Not Loaded Then
            ' Settings saved by an earlier run are not this run's.
            IO.File.Delete(IO.Path.Combine(Peach.GetDLLPath(), "Peach.ini"))
            Host.Load(GetType(Peach.ExtensionApp).Assembly)
            Loaded = True
        End If
        Host.Reset()
        Input.Add(replies)
        Windows.Clear()
        Answer = Sub(f) f.DialogResult = DialogResult.Cancel
        Clock?.Dispose()
        Clock = New Timer With {.Interval = 50}
        ' The answer runs after the tick, with the clock going again, so that a window it opens is answered too.
        AddHandler Clock.Tick, Sub()
                                   Dim f = System.Windows.Forms.Application.OpenForms.Cast(Of Form).LastOrDefault(Function(x) x.Modal AndAlso x.Visible)
                                   If f Is Nothing Then Return
                                   Clock.Stop()
                                   Windows.Add(f.Text)
                                   f.BeginInvoke(New Action(Sub()
                                                                Clock.Start()
                                                                If Windows.Count > 20 Then f.Close() Else Answer(f)
                                                            End Sub))
                               End Sub
        Clock.Start()
    End Sub

    ''' <summary>What to do with each window the command opens (it must close it, or it is asked again).</summary>
    Public Sub OnWindow(act As Action(Of Form))
        Answer = act
    End Sub

    ''' <summary>Adds the entity to model space, tagged with app's code and values when app is given.</summary>
    Public Function Add(Of T As Entity)(e As T, Optional app As String = Nothing, Optional code As Integer = 0, Optional values As Object() = Nothing) As T
        Dim db = Host.Database
        Using tr = db.TransactionManager.StartTransaction()
            Dim bt As BlockTable = tr.GetObject(db.BlockTableId, OpenMode.ForRead)
            Dim ms As BlockTableRecord = tr.GetObject(bt(BlockTableRecord.ModelSpace), OpenMode.ForWrite)
            ms.AppendEntity(e)
            tr.AddNewlyCreatedDBObject(e, True)
            tr.Commit()
        End Using
        If app IsNot Nothing Then Tag(e, app, code, values)
        Return e
    End Function

    ''' <summary>Sets the entity's data for app: the code (1070), then each value as text (1000), number (1040) or point (1010).</summary>
    Public Sub Tag(e As Entity, app As String, code As Integer, Optional values As Object() = Nothing)
        Dim rb As New ResultBuffer(New TypedValue(1001, app), New TypedValue(1070, code))
        For Each v In If(values, {})
            rb.Add(New TypedValue(If(TypeOf v Is String, 1000, If(TypeOf v Is Point3d, 1010, 1040)), v))
        Next
        e.XData = rb
    End Sub

    Public Function Run(name As String) As Boolean
        Return Host.Run(name)
    End Function

    ''' <summary>The drawing's entities of type T.</summary>
    Public Function All(Of T As Entity)() As List(Of T)
        Return Host.Database.ModelSpace.OfType(Of T).ToList()
    End Function

    Public Function P(x As Double, y As Double) As Point3d
        Return New Point3d(x, y, 0)
    End Function
End Module
