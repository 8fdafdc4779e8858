' Draws temporary on-screen markers in the active CAD document. It declares the grdraw entry
' points that several CAD hosts export, each bound to its own executable. DisplayPosition
' recenters the view when a point lies outside it and then draws a crosshair scaled to the view.
' DisplayDirection draws a fixed-size arrow from a point toward a second point. Both route every
' stroke, in color 2 with no highlight, through the private acedGrDraw helper.
Imports Gssoft.Gscad
Imports Gssoft.Gscad.ApplicationServices.Core
Imports Gssoft.Gscad.DatabaseServices
Imports Gssoft.Gscad.EditorInput
Imports Gssoft.Gscad.Geometry
Imports System
Imports System.Runtime.InteropServices

Public Module GrDraw
	''' <summary>
	''' Each import names one host's module, and P/Invoke resolves it only on the first call, so
	''' declaring all of them does not fail when only one host is running.
	''' </summary>
	<DllImport("pcad.exe", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="sds_grdraw")> _
	Public Function sdsGrDrawProgecad(ByVal fromPoint() As Double, ByVal toPoint() As Double, ByVal color As Integer, ByVal hl As Integer) As Integer
	End Function
	<DllImport("Icad.exe", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="sds_grdraw")> _
	Public Function sdsGrDrawActcad(ByVal fromPoint() As Double, ByVal toPoint() As Double, ByVal color As Integer, ByVal hl As Integer) As Integer
	End Function
	<DllImport("accore.dll", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="acedGrDraw")> _
	Public Function acedGrDraw2013(ByVal fromPoint() As Double, ByVal toPoint() As Double, ByVal color As Integer, ByVal hl As Integer) As Integer
	End Function
	<DllImport("acad.exe", CallingConvention:=CallingConvention.Cdecl, EntryPoint:="acedGrDraw")> _
	Public Function acedGrDraw2012(ByVal fromPoint() As Double, ByVal toPoint() As Double, ByVal color As Integer, ByVal hl As Integer) As Integer
	End Function
	<DllImport("ZWCAD.exe", CallingConvention:= _
   CallingConvention.Cdecl, EntryPoint:="zcedGrDraw")> _
	Public Function zcedGrDraw(ByVal fromPoint() As Double, ByVal toPoint() As Double, ByVal color As Integer, ByVal hl As Integer) As Integer
	End Function
	<System.Runtime.InteropServices.DllImport("user32.dll")> _
	Private Function SetFocus(ByVal hWnd As IntPtr) As IntPtr
	End Function

	''' <summary>
	''' 显示一个坐标点
	''' </summary>
	''' <param name="X">点坐标</param>
	''' <param name="Y">点坐标</param>
	Public Sub DisplayPosition(ByVal x As Double, ByVal y As Double)
		Dim oEditor = Application.DocumentManager.MdiActiveDocument.Editor
		Dim oView = oEditor.GetCurrentView()

		' The comparisons are strict, so a point exactly on the view's edge counts as outside. For
		' example, with center (0,0), width 100 and height 50, x=60 is outside and the view is
		' recentered on (60,y) at the same size.
		If Not (x < oView.CenterPoint.X + oView.Width / 2 And x > oView.CenterPoint.X - oView.Width / 2 And y < oView.CenterPoint.Y + oView.Height / 2 And y > oView.CenterPoint.Y - oView.Height / 2) Then
			Dim v_newview = New ViewTableRecord()
			v_newview.CenterPoint = New Point2d(x, y)
			' Width and height are kept but never below 10 drawing units.
			v_newview.Width = Math.Max(10, oView.Width)
			v_newview.Height = Math.Max(10, oView.Height)
			Application.DocumentManager.MdiActiveDocument.Editor.SetCurrentView(v_newview)
		Else
			' A point inside the view leaves it unchanged: the current view is reapplied.
			Application.DocumentManager.MdiActiveDocument.Editor.SetCurrentView(oEditor.GetCurrentView())
		End If

		' The marker scales with the shorter side of the view as it was before recentering. For
		' example, with width 100 and height 50, each arm runs from 5 to about 0.83 units out from
		' the point.
		Dim vl_minSide As Double = Math.Min(oView.Width, oView.Height)

		' Four arms point inward and stop short of the point, leaving a gap around it.
		acedGrDraw(New Double() {x, y - vl_minSide / 10, 0}, New Double() {x, y - vl_minSide / 60, 0}, 2, 0)
		acedGrDraw(New Double() {x, y + vl_minSide / 10, 0}, New Double() {x, y + vl_minSide / 60, 0}, 2, 0)
		acedGrDraw(New Double() {x - vl_minSide / 10, y, 0}, New Double() {x - vl_minSide / 60, y, 0}, 2, 0)
		acedGrDraw(New Double() {x + vl_minSide / 10, y, 0}, New Double() {x + vl_minSide / 60, y, 0}, 2, 0)
		' A small center cross fills the gap. With the 50-unit side it is 0.5 units across.
		acedGrDraw(New Double() {x, y - vl_minSide / 200, 0}, New Double() {x, y + vl_minSide / 200, 0}, 2, 0)
		acedGrDraw(New Double() {x - vl_minSide / 200, y, 0}, New Double() {x + vl_minSide / 200, y, 0}, 2, 0)
		' The vectors are temporary, so the screen is refreshed for them to show.
		Application.UpdateScreen()
		oView.Dispose()
	End Sub

	''' <summary>
	''' 显示一个方向
	''' </summary>
	''' <param name="X">点坐标</param>
	''' <param name="Y">点坐标</param>
	''' <param name="directionX">方向X坐标</param>
	''' <param name="directionY">方向Y坐标</param>
	Public Sub DisplayDirection(ByVal x As Double, ByVal y As Double, ByVal directionX As Double, ByVal directionY As Double)
		' The arrow has a fixed shaft of 1 drawing unit, and its two barbs start 0.5 units from
		' (x,y). The angle is an azimuth, from +Y clockwise, as the sines and cosines below take
		' it. When the direction point equals (x,y), Atan2 returns 0 and the arrow is still drawn.
		Dim ang As Double = Math.Atan2(directionX - x, directionY - y)
		Dim point1 = New Double(2) {}
		Dim point2 = New Double(2) {}

		point1(0) = x
		point1(1) = y
		point2(0) = x + Math.Sin(ang) * 1
		point2(1) = y + Math.Cos(ang) * 1
		acedGrDraw(point1, point2, 2, 0)
		' The barbs sit at plus and minus 120 degrees from the direction, 0.5 out, and each joins
		' the tip. For example, with ang 0 the tip is (x,y+1) and the barbs are (x±0.433,y-0.25).
		point1(0) = x + Math.Sin(ang - Math.PI * 2 / 3) * 0.5
		point1(1) = y + Math.Cos(ang - Math.PI * 2 / 3) * 0.5
		acedGrDraw(point1, point2, 2, 0)
		point1(0) = x + Math.Sin(ang + Math.PI * 2 / 3) * 0.5
		point1(1) = y + Math.Cos(ang + Math.PI * 2 / 3) * 0.5
		acedGrDraw(point1, point2, 2, 0)
	End Sub


	''' <summary>
	''' Takes the grdraw arguments: from and to points as three-element arrays, a color number and a
	''' highlight flag.
	''' </summary>
	Private Function acedGrDraw(ByVal fromPoint() As Double, ByVal toPoint() As Double, ByVal color As Integer, ByVal hl As Integer) As Integer
	End Function
End Module
