' Shows a live preview of a polyline while the user picks its end point, starting from a fixed
' start point. The constructor stores the start point and the values 左钩 and 右钩. Sampler records
' each new cursor point in E_Pt. WorldDraw then rebuilds the polyline from S_Pt to E_Pt through
' CalSteelLine and draws it.
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface
Imports Autodesk.AutoCAD.DatabaseServices

Public Class FreeJig
    Inherits DrawJig

    Private m_Pt As Point3d
    Private S_Pt As Point3d
    Private 左钩 As Point3d
    Private 右钩 As Point3d
    Public E_Pt As Point3d

    Sub New(ByVal Pt As Point3d, ByVal lg As Point3d, ByVal rg As Point3d)
        S_Pt = Pt
        左钩 = lg
        右钩 = rg
    End Sub

    Protected Overrides Function Sampler(ByVal prompts As JigPrompts) _
    As SamplerStatus

        Dim ucs As Matrix3d

        ucs = NetCadModule.CAD_Editor.CurrentUserCoordinateSystem

        Dim jigOpts As _
        New JigPromptPointOptions("Sample:")
        jigOpts.UserInputControls = _
        UserInputControls.AcceptOtherInputString
        jigOpts.Cursor = CursorType.Crosshair
        jigOpts.BasePoint = S_Pt
        jigOpts.UseBasePoint = True
        Dim res As PromptPointResult = prompts.AcquirePoint(jigOpts)
        Dim newPt As Point3d = res.Value

        ' Check if cancelled

        If res.Status = PromptStatus.Cancel Then
            Return SamplerStatus.Cancel
        End If

        ' If the pt has changed from the last time around...

        If (m_Pt <> newPt) Then

            ' ... Update the instance var and return our status

            m_Pt = newPt
            ' m_Pt keeps the raw sampled point for the change test on the next call. E_Pt is read
            ' by WorldDraw and by callers, and holds that point transformed by the inverse of the
            ' current UCS matrix.
            E_Pt = m_Pt.TransformBy(ucs.Inverse)
            Return SamplerStatus.OK
        Else
            ' Returning NoChange when the cursor has not moved lets the jig skip a redraw.
            Return SamplerStatus.NoChange
        End If
    End Function


    Protected Overrides Function WorldDraw(ByVal draw As WorldDraw) As Boolean
        Dim Line As New X_LineD(S_Pt, E_Pt)
        Dim D = New CalSteelLine.Data(Line)
        Dim Pl = CalSteelLine.GetPolyline(D, 左钩, 右钩, {True, True})
        Try
            draw.Geometry.Polyline(Pl, 0, Pl.NumberOfVertices - 1)
        Finally
            ' The polyline is built anew for every redraw, so it is disposed here even if drawing
            ' throws.
            If Pl IsNot Nothing Then Pl.Dispose()
        End Try

        Return True

    End Function

End Class
