Imports System.Data
Imports Gssoft.Gscad.DatabaseServices
Imports Gssoft.Gscad.Geometry
Imports SharpMap.Data
Imports Sydevex.Maps.Dwg
Imports Polyline = Gssoft.Gscad.DatabaseServices.Polyline
Imports Point3d = Gssoft.Gscad.Geometry.Point3d

' SydevexMapsDwg: CAD entities <-> geometries, on entities of the CAD stand-in (stubs/Gscad).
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

    ' A parcel with an arc side, bulging out (ccw, +0.4) and in (cw, -0.4), as a lightweight polyline and as a 2D
    ' polyline, simple (read vertex by vertex) or curve-fit (read through its explode, which gives arcs): the
    ' points of the arc lie on its circle and the polygon keeps the area of the true shape.
    <Fact> Public Sub BulgeBecomesArcPointsWithTheTrueArea()
        Dim db = Gssoft.Gscad.ApplicationServices.Application.DocumentManager.Add("").Database
        For Each bulge In {0.4, -0.4}
            Dim pl = Square(True)
            pl.SetBulgeAt(1, bulge)
            Dim arc = pl.GetArcSegmentAt(1)
            Dim lineStrings As New Dictionary(Of String, LineString) From {{"lightweight", New DwgToGeom(New GeometryFactory()).GetLineString(pl)}}
            For Each type In {Poly2dType.SimplePoly, Poly2dType.FitCurvePoly}
                Dim pl2d As New Polyline2d(type, New Point3dCollection(Enumerable.Range(0, 4).Select(Function(i) pl.GetPoint3dAt(i)).ToArray()), 0, True, 0, 0, New DoubleCollection({0, bulge, 0, 0}))
                Using tr = db.TransactionManager.StartTransaction()
                    CType(tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord).AppendEntity(pl2d)
                    tr.AddNewlyCreatedDBObject(pl2d, True)
                    tr.Commit()
                End Using
                lineStrings.Add(type.ToString(), New DwgToGeom(New GeometryFactory()).GetLineString(pl2d))
            Next
            For Each kind In lineStrings.Keys
                Dim ls = lineStrings(kind)
                ' v0, v1 (the arc's start), the arc's inner points, v2, v3, v0 (explode: each line's two ends)
                Dim arcPoints = ls.Coordinates.Skip(2).TakeWhile(Function(c) Not c.Equals2D(New Coordinate(476030, 4204025))).ToList()
                Assert.True(arcPoints.Count > 5, $"{kind}, bulge {bulge}: {arcPoints.Count} points inside the arc")
                For Each c In arcPoints
                    Assert.Equal(arc.Radius, Math.Sqrt((c.X - arc.Center.X) ^ 2 + (c.Y - arc.Center.Y) ^ 2), 6)
                Next
                Assert.True(arcPoints.Zip(arcPoints.Skip(1), Function(a, b) b.Y > a.Y).All(Function(x) x), $"{kind}: the arc runs from its start to its end")
                Dim area = ls.Factory.CreatePolygon(ls.Coordinates).Area
                ' chords within the 0.05 tolerance of the arc: the area differs by less than tolerance x arc length
                Dim arcLength = pl.Length - 85
                Assert.True(Math.Abs(area - pl.Area) < 0.05 * arcLength, $"{kind}, bulge {bulge}: polygon {area}, true shape {pl.Area}")
            Next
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
        ' an arc of about 1.5 tolerance steps (0.3 rad at radius 10): each chord's middle within the 0.05 tolerance
        Dim shortArc = toGeom.GetGeometry(New Arc(New Point3d(100, 100, 0), 10, 0, 0.3)).Coordinates
        Assert.True(shortArc.Zip(shortArc.Skip(1), Function(a, b) 10 - New Coordinate((a.X + b.X) / 2, (a.Y + b.Y) / 2).Distance(New Coordinate(100, 100))).All(Function(d) d <= 0.05))
        Dim point = toGeom.GetGeometry(New DBPoint(New Point3d(476000, 4204000, 150.25)))
        Assert.Equal(150.25, point.Coordinate.Z)
        Assert.Throws(Of ArgumentException)(Function() toGeom.GetGeometry(New Circle()))
    End Sub

    ' Block references whose block comment declares the properties in mixed case ("Kaek STRING", "Area DOUBLE"):
    ' the attributes, whose tags are upper case, fill them, and a value that is no number goes to the error table.
    <Fact> Public Sub BlockAttributesFillThePropertiesTheCommentDeclaresInAnyCase()
        Dim db = Gssoft.Gscad.ApplicationServices.Application.DocumentManager.Add("").Database
        Dim ids As New List(Of ObjectId)
        Using tr = db.TransactionManager.StartTransaction()
            Dim block As New BlockTableRecord With {.Name = "PARCEL", .Comments = "Kaek STRING" & vbCrLf & "Area DOUBLE"}
            CType(tr.GetObject(db.BlockTableId, OpenMode.ForWrite), BlockTable).Add(block)
            tr.AddNewlyCreatedDBObject(block, True)
            Dim space = CType(tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
            For Each area In {"750", "no area"}
                Dim reference As New BlockReference(New Point3d(476015, 4204012, 0), block.ObjectId)
                ids.Add(space.AppendEntity(reference))
                tr.AddNewlyCreatedDBObject(reference, True)
                For Each attribute In {New AttributeReference(reference.Position, "050681203001", "KAEK", ObjectId.Null), New AttributeReference(reference.Position, area, "AREA", ObjectId.Null)}
                    reference.AttributeCollection.AppendAttribute(attribute)
                    tr.AddNewlyCreatedDBObject(attribute, True)
                Next
            Next
            tr.Commit()
        End Using
        Dim errors As FeatureDataTable = Nothing
        Dim table = New DwgToGeom(New GeometryFactory()).BlocksToDataTables(ids, errors).Single()
        Assert.Equal({"050681203001", "050681203001"}, table.Rows.Cast(Of DataRow)().Select(Function(r) r("Kaek")))
        Assert.Equal(750.0, table.Rows(0)("Area"))
        Assert.Equal("no area", errors.Rows.Cast(Of DataRow)().Single()("AttributeValue"))
    End Sub
End Class
