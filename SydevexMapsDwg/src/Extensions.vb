' Helpers that turn a GeoAPI coordinate into a CAD point, copying X, Y and Z, or X and Y only,
' with no rounding and no NaN handling.
Imports GeoAPI.Geometries

Imports Gssoft.Gscad.DatabaseServices
Imports Gssoft.Gscad.Geometry

Friend Module Extensions
	Public Function ToPoint3d(ByVal Coordinate As Coordinate)
		Return New Point3d(Coordinate.X, Coordinate.Y, Coordinate.Z)
	End Function

	Public Function ToPoint2d(ByVal Coordinate As Coordinate)
		Return New Point2d(Coordinate.X, Coordinate.Y)
	End Function
End Module
