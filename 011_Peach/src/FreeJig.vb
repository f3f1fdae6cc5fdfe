' Previews a steel line while the user picks the end point of a wall: the start point and both
' hook points are fixed when the jig is created. Sampler turns each cursor point into E_Pt, and
' WorldDraw builds and draws a polyline from S_Pt to E_Pt with those hooks.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.GraphicsInterface

Public Class FreeJig
	Inherits DrawJig

	Dim m_Pt As Point3d

	Private S_Pt As Point3d
	Private 左钩 As Point3d
	Private 右钩 As Point3d
	Public E_Pt As Point3d

	Public Sub New(ByVal Pt As Point3d, lg As Point3d, rg As Point3d)
		S_Pt = Pt
		左钩 = lg
		右钩 = rg
	End Sub

	Protected Overrides Function Sampler(ByVal prompts As JigPrompts) As SamplerStatus

		Dim cs As Matrix3d = CAD_Editor.CurrentUserCoordinateSystem
		Dim opt As New JigPromptPointOptions("点取墙的终止点")
		With opt
			.UserInputControls = UserInputControls.AcceptOtherInputString
			.Cursor = CursorType.NotSpecified
			.BasePoint = S_Pt
			.UseBasePoint = True
		End With

		Dim res As PromptPointResult = prompts.AcquirePoint(opt)
		Dim pt1 As Point3d = res.Value

		' Only Cancel ends the jig; any other status, including typed text allowed by
		' AcceptOtherInputString, uses res.Value.
		If res.Status = PromptStatus.Cancel Then
			Return SamplerStatus.Cancel
		Else
			' An unchanged point returns NoChange, so no redraw is requested.
			If Not m_Pt = pt1 Then
				m_Pt = pt1
				' E_Pt is the sampled point under the inverse of the current UCS matrix; it is
				' public so the caller can read the final end point.
				E_Pt = m_Pt.TransformBy(cs.Inverse)
				Return SamplerStatus.OK
			Else
				Return SamplerStatus.NoChange
			End If
		End If

	End Function

	Protected Overrides Function WorldDraw(ByVal draw As WorldDraw) As Boolean

		Dim itm As New X_LineD(S_Pt, E_Pt)
		Dim sici As New CalSteelLine.Data(itm)

		' The polyline is rebuilt on every draw and disposed right after.
		Using pline As Autodesk.AutoCAD.DatabaseServices.Polyline = CalSteelLine.GetPolyline(sici, 左钩, 右钩, {True, True})

			draw.Geometry.Polyline(pline, 0, pline.NumberOfVertices - 1)

		End Using

		Return True
	End Function

End Class
