Imports Gssoft.Gscad.DatabaseServices
Imports Gssoft.Gscad.Geometry
Imports Sydevex.Maps.Dwg
Imports Polyline = Gssoft.Gscad.DatabaseServices.Polyline
Imports Point3d = Gssoft.Gscad.Geometry.Point3d

' 005 SydevexMapsDwg: CAD entities <-> geometries, on entities of the CAD stand-in (stubs/Gscad).
Public Class DwgTests

    Private Shared Function Square(closed As Boolean) As Polyline
        Dim pl As New Polyline()
        pl.AddVertexAt(0, New Point2d(476000, 4204000), 0, 0, 0)
        pl.AddVertexAt(1, New Point2d(476030, 4204000), 0, 0, 0)
        pl.AddVertexAt(2, New Point2d(476030, 4204025), 0, 0, 0)
        pl.AddVertexAt(3, New Point2d(476000, 4204025), 0, 0, 0)
        pl.Closed = closed
        Return pl
    End Function

    <Fact> Public Sub ClosedPolylineToPolygonAndBack()
        Dim ls = CType(New DwgToGeom(New GeometryFactory()).GetGeometry(Square(True)), LineString)
        Assert.Equal(5, ls.NumPoints)
        Assert.True(ls.IsClosed)
        Dim polygon = ls.Factory.CreatePolygon(ls.Coordinates)
        Assert.Equal(750.0, polygon.Area, 6)
        Dim back = New GeomToDwg(New GeometryFactory()).GetPolyline(polygon)
        Assert.Single(back)
        Assert.Equal(4, back(0).NumberOfVertices)
        Assert.True(back(0).Closed)
        Assert.Equal(750.0, back(0).Area, 6)
        Assert.Equal(New Point2d(476030, 4204025), back(0).GetPoint2dAt(2))
    End Sub

    ' A parcel with an arc side, bulging out (ccw, +0.4) and in (cw, -0.4): the points of the arc lie on its
    ' circle and the polygon keeps the area of the true shape.
    <Fact> Public Sub BulgeBecomesArcPointsWithTheTrueArea()
        For Each bulge In {0.4, -0.4}
            Dim pl = Square(True)
            pl.SetBulgeAt(1, bulge)
            Dim arc = pl.GetArcSegmentAt(1)
            Dim ls = New DwgToGeom(New GeometryFactory()).GetLineString(pl)
            ' v0, v1 (the arc's start), the arc's inner points, v2, v3, v0
            Dim arcPoints = ls.Coordinates.Skip(2).TakeWhile(Function(c) Not c.Equals2D(New Coordinate(476030, 4204025))).ToList()
            Assert.True(arcPoints.Count > 5, $"bulge {bulge}: {arcPoints.Count} points inside the arc")
            For Each c In arcPoints
                Assert.Equal(arc.Radius, Math.Sqrt((c.X - arc.Center.X) ^ 2 + (c.Y - arc.Center.Y) ^ 2), 6)
            Next
            Assert.True(arcPoints.Zip(arcPoints.Skip(1), Function(a, b) b.Y > a.Y).All(Function(x) x), "the arc runs from its start to its end")
            Dim area = ls.Factory.CreatePolygon(ls.Coordinates).Area
            ' chords within the 0.05 tolerance of the arc: the area differs by less than tolerance x arc length
            Dim arcLength = pl.Length - 85
            Assert.True(Math.Abs(area - pl.Area) < 0.05 * arcLength, $"bulge {bulge}: polygon {area}, true shape {pl.Area}")
        Next
    End Sub

    <Fact> Public Sub TextsBecomePointsWithTheirValues()
        Dim toGeom As New DwgToGeom(New GeometryFactory())
        Dim text = toGeom.GetFeature(New DBText() With {.Position = New Point3d(476012, 4204012, 0), .TextString = "050681203001"})
        Assert.Equal("050681203001", text.Attributes("Value"))
        Assert.Equal(New Coordinate(476012, 4204012), text.Geometry.Coordinate)
        Dim mtext = toGeom.GetFeature(New MText() With {.Location = New Point3d(1, 2, 0), .Contents = "{\fArial|b0;ΚΑΕΚ}\P050681203002"})
        Assert.Equal("ΚΑΕΚ" & vbLf & "050681203002", mtext.Attributes("Value"))
        Assert.Throws(Of ArgumentException)(Function() toGeom.GetFeature(New Line()))
    End Sub

    <Fact> Public Sub LineArcAndPointBecomeGeometries()
        Dim toGeom As New DwgToGeom(New GeometryFactory())
        Dim line = toGeom.GetGeometry(New Line(New Point3d(0, 0, 0), New Point3d(10, 5, 0)))
        Assert.Equal({New Coordinate(0, 0), New Coordinate(10, 5)}, line.Coordinates)
        Dim arc = toGeom.GetGeometry(New Arc(New Point3d(100, 100, 0), 10, 0, Math.PI / 2))
        Assert.Equal(110.0, arc.Coordinates.First().X, 9)
        Assert.Equal(110.0, arc.Coordinates.Last().Y, 9)
        Assert.True(arc.Coordinates.All(Function(c) Math.Abs(c.Distance(New Coordinate(100, 100)) - 10) < 0.000001))
        Dim point = toGeom.GetGeometry(New DBPoint(New Point3d(476000, 4204000, 150.25)))
        Assert.Equal(150.25, point.Coordinate.Z)
        Assert.Throws(Of ArgumentException)(Function() toGeom.GetGeometry(New Circle()))
    End Sub
End Class
