' Converts GeoAPI geometries into CAD entities: points, line segments, 2D and 3D polylines, and
' hatches. Point conversion goes through GetPoint3d or GetPoint2d, which apply the shared
' precision model. GetPolyline(ILineString) and GetLoop copy raw X and Y instead. Rings drop their
' repeated closing coordinate and rely on the entity's closed flag, while open line strings keep
' every coordinate. GetEntity and GetEntities pick a converter by class name or by geometry type.
' Every entity is returned new, and none is added to a database here.
Imports GeoAPI.Geometries

Imports Gssoft.Gscad
Imports Gssoft.Gscad.ApplicationServices.Core
Imports Gssoft.Gscad.DatabaseServices
Imports Gssoft.Gscad.EditorInput
Imports Gssoft.Gscad.Geometry
Imports Gssoft.Gscad.Internal

Public Class GeomToDwg

	''' <summary>
	''' Set by either constructor and created lazily by the GeometryFactory property if it is still
	''' Nothing, for example after New(Nothing).
	''' </summary>
	Dim m_GeometryFactory As IGeometryFactory

	Public ReadOnly Property GeometryFactory As IGeometryFactory
		Get
			If m_GeometryFactory Is Nothing Then m_GeometryFactory = GeoAPI.GeometryServiceProvider.Instance.CreateGeometryFactory
			Return m_GeometryFactory
		End Get
	End Property

	Public ReadOnly Property PrecisionModel As IPrecisionModel
		Get
			Return GeometryFactory.PrecisionModel
		End Get
	End Property

	Public Sub New()
		' The default constructor uses the factory from the registered GeoAPI geometry service.
		MyClass.New(GeoAPI.GeometryServiceProvider.Instance.CreateGeometryFactory())
	End Sub

	Public Sub New(ByVal factory As IGeometryFactory)
		m_GeometryFactory = factory
	End Sub

	''' <summary>
	''' 获取一个三维点
	''' </summary>
	''' <param name="coordinate">坐标</param>
	''' <returns></returns>
	Public Function GetPoint3d(ByVal coordinate As Coordinate) As Point3d
		' A NaN ordinate, for example the Z of a 2D coordinate, becomes 0 before it is rounded.
		' Under a fixed precision model MakePrecise snaps each value to that model's grid, and
		' under a floating model the value is left as it is.
		Return New Point3d(PrecisionModel.MakePrecise(ZeroIfNaN(coordinate.X)), PrecisionModel.MakePrecise(ZeroIfNaN(coordinate.Y)), PrecisionModel.MakePrecise(ZeroIfNaN(coordinate.Z)))
	End Function

	Public Function GetPoint3d(ByVal point As IPoint) As Point3d
		Return GetPoint3d(point.Coordinate)
	End Function

	Private Function ZeroIfNaN(ByVal v As Double) As Double
		If Double.IsNaN(v) Then
			Return 0
		Else
			Return v
		End If
	End Function

	''' <summary>
	''' 获取一个二维点
	''' </summary>
	''' <param name="coordinate">坐标</param>
	Public Function GetPoint2d(ByVal coordinate As Coordinate) As Point2d
		' Unlike GetPoint3d, a NaN X or Y is passed on to MakePrecise unchanged.
		Return New Point2d(PrecisionModel.MakePrecise(coordinate.X), PrecisionModel.MakePrecise(coordinate.Y))
	End Function

	Public Function GetPoint2d(ByVal point As IPoint) As Point2d
		Return GetPoint2d(point.Coordinate)
	End Function


	''' <summary>
	''' 获取CAD插入点
	''' </summary>
	''' <param name="point">点</param>
	Public Function GetDbPoint(ByVal point As IPoint) As DBPoint
		Return New DBPoint(GetPoint3d(point))
	End Function

	''' <summary>
	''' 获取一个多义线
	''' </summary>
	''' <param name="lineString">线</param>
	Public Function GetPolyline(ByVal lineString As ILineString) As Polyline
		Dim newpolyline = New Polyline()
		Dim i As Integer

		' Vertices take the raw X and Y without the precision model, and i starts at 0 as the
		' insertion index.
		For Each coordinate In lineString.Coordinates
			newpolyline.AddVertexAt(i, New Point2d(coordinate.X, coordinate.Y), 0, 0, 0)
			i += 1
		Next

		' Elevation comes from the first coordinate's Z, with NaN read as 0, so the line string
		' needs at least one coordinate.
		newpolyline.Elevation = CDbl(IIf(Double.IsNaN(lineString.Coordinates(0).Z), 0, lineString.Coordinates(0).Z))
		' The polyline is closed only when the start and end points are exactly equal, with no
		' tolerance.
		newpolyline.Closed = lineString.StartPoint.EqualsExact(lineString.EndPoint)
		newpolyline.MinimizeMemory()
		Return newpolyline
	End Function

	''' <summary>
	''' 获取一个多义线
	''' </summary>
	''' <param name="linearRing">多边形的边缘</param>
	''' <returns></returns>
	Public Function GetPolyline(ByVal linearRing As ILinearRing) As Polyline
		Dim newpolyline = New Polyline()

		' A ring of n coordinates repeats its first one at index n-1, so only 0 to n-2 are added.
		' For example, a 5-coordinate square gives 4 vertices, and Closed draws the fourth edge.
		For i As Integer = 0 To linearRing.NumPoints - 2
			Dim coordinate = linearRing.Coordinates(i)
			newpolyline.AddVertexAt(i, GetPoint2d(coordinate), 0, 0, 0)
		Next i

		newpolyline.Closed = True
		newpolyline.MinimizeMemory()
		Return newpolyline
	End Function

	''' <summary>
	''' 获取一个多义线
	''' </summary>
	''' <param name="polygon">多边形</param>
	''' <returns></returns>
	Public Function GetPolyline(ByVal polygon As IPolygon) As Polyline()
		' The shell comes first, then each hole in ring order, as separate unlinked polylines.
		Dim plArray = New List(Of Polyline)()
		plArray.Add(GetPolyline(polygon.Shell))

		For Each holeRing In polygon.Holes
			plArray.Add(GetPolyline(holeRing))

		Next
		Return plArray.ToArray()
	End Function

	Public Function GetPolyline3d(ByVal lineString As ILineString) As Polyline3d
		Dim points = New Point3dCollection()

		For Each coordinate In lineString.Coordinates
			points.Add(GetPoint3d(coordinate))
		Next

		' Every coordinate is kept, and the closed flag follows exact equality of the endpoints.
		Return New Polyline3d(Poly3dType.SimplePoly, points, lineString.StartPoint.EqualsExact(lineString.EndPoint))
	End Function

	Public Function GetPolyline3d(ByVal linearRing As ILinearRing) As Polyline3d
		Dim points = New Point3dCollection()

		For Each coordinate In linearRing.Coordinates.Take(linearRing.NumPoints - 1)
			points.Add(GetPoint3d(coordinate))
		Next

		' The ring's repeated closing coordinate is left out, and the closed polyline draws that
		' segment instead.
		Return New Polyline3d(Poly3dType.SimplePoly, points, True)
	End Function

	Public Function GetPolyline2d(ByVal lineString As ILineString) As Polyline2d
		Dim points = New Point3dCollection()

		For Each coordinate In lineString.Coordinates
			points.Add(GetPoint3d(coordinate))
		Next

		' The arguments are the vertex type, the points, elevation 0, the closed flag, start and
		' end width 0, and no bulges.
		Return New Polyline2d(Poly2dType.SimplePoly, points, 0, lineString.StartPoint.EqualsExact(lineString.EndPoint), 0, 0, Nothing)
	End Function

	Public Function GetPolyline2d(ByVal linearRing As ILinearRing) As Polyline2d
		Dim points = New Point3dCollection()

		' The ring's repeated closing coordinate is left out: the closed polyline draws that segment.
		For Each coordinate In linearRing.Coordinates.Take(linearRing.NumPoints - 1)
			points.Add(GetPoint3d(coordinate))
		Next

		Return New Polyline2d(Poly2dType.SimplePoly, points, 0, True, 0, 0, Nothing)
	End Function

	Public Function GetHatch(ByVal polygon As IPolygon, Optional ByVal hatchpattern As String = "_USER") As Hatch
		Dim hatch = New Hatch()
		' The shell becomes the external loop and each hole a default loop. GetLoop keeps the
		' ring's closing coordinate.
		hatch.AppendLoop(HatchLoopTypes.External, GetLoop(polygon.Shell), New DoubleCollection(polygon.Shell.Coordinates.Count - 1))

		For Each holering In polygon.Holes
			hatch.AppendLoop(HatchLoopTypes.[Default], GetLoop(holering), New DoubleCollection(holering.Coordinates.Count - 1))

		Next
		' A user-defined pattern is set with the given name, "_USER" when the caller passes none.
		hatch.SetHatchPattern(HatchPatternType.UserDefined, hatchpattern)
		Return hatch
	End Function

	Public Function GetLine(ByVal lineSegment As NetTopologySuite.Geometries.LineSegment) As Line
		Dim line = New Line()
		line.StartPoint = GetPoint3d(lineSegment.P0)
		line.EndPoint = GetPoint3d(lineSegment.P1)
		Return line
	End Function

	Private Function GetLoop(ByVal ring As ILinearRing) As Point2dCollection
		' Raw X and Y are used here, without the precision model and including the repeated
		' closing coordinate.
		Dim coordinates As New List(Of Coordinate)(ring.Coordinates)

		Dim point2ds = coordinates.Select(Function(x)
										  Return New Point2d(x.X, x.Y)
									  End Function).ToArray()

		Return New Point2dCollection(point2ds)
	End Function

	Public Function GetEntity(ByVal rxClassName As String, ByVal geometry As IGeometry) As Entity
		' The RX class name decides the target, not the geometry. Each line-like name casts the
		' geometry to ILineString and fails on anything else, point and block-reference names
		' become a DBPoint, and any other name throws.
		Select Case rxClassName
			Case "AcDbPolyline", "AcDbLine", "AcDbMline", "AcDb2dPolyline", "AcDb3dPolyline"
				Return GetPolyline(DirectCast(geometry, ILineString))
			Case "AcDbPoint", "AcDbBlockReference"
				Return GetDbPoint(DirectCast(geometry, IPoint))
			Case Else
				Throw New ArgumentException([String].Format("Geometry conversion from {0} to {1} is not supported.", rxClassName, geometry.GeometryType))
		End Select
	End Function

	Public Function GetEntities(ByVal geometry As IGeometry) As List(Of Entity)
		Dim entities = New List(Of Entity)()

		' A single geometry reports one part, itself, while a collection yields its members. Any
		' member that is not a point, line string or polygon is skipped, such as a nested
		' collection.
		For i As Integer = 0 To geometry.NumGeometries - 1
			Dim geom = geometry.GetGeometryN(i)

			If TypeOf geom Is IPoint Then
				entities.Add(GetDbPoint(TryCast(geom, IPoint)))
			ElseIf TypeOf geom Is ILineString Then
				' Linear rings also take this branch, because they are line strings.
				entities.Add(GetPolyline(TryCast(geom, ILineString)))
			ElseIf TypeOf geom Is IPolygon Then
				' One polygon adds its shell and then its holes as separate polylines.
				entities.AddRange(GetPolyline(TryCast(geom, IPolygon)))
			End If
		Next

		Return entities
	End Function
End Class
