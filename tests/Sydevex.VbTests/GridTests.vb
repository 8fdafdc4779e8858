Imports OSGeo.GDAL
Imports Sydevex.Maps.Grids

' SydevexMapsGrids on small grids the tests write.
Public Class GridTests

    ' 6 x 5 cells of 10 m from (1000, 2000); the node in column u, row w holds 0.5 u^2 + 2.5 w.
    Private Shared Function WriteQuadraticGrid() As String
        Dim path = IO.Path.GetTempFileName()
        Dim lines As New List(Of String) From {"ncols 6", "nrows 5", "xllcorner 1000", "yllcorner 2000", "cellsize 10", "NODATA_value -9999"}
        For w = 4 To 0 Step -1
            lines.Add(String.Join(" ", Enumerable.Range(0, 6).Select(Function(u) (0.5 * u * u + 2.5 * w).ToString(CultureInfo.InvariantCulture))))
        Next
        File.WriteAllLines(path, lines)
        Return path
    End Function

    <Fact> Public Sub ReadsSavesAndInterpolatesUnderGreekCulture()
        Dim path = WriteQuadraticGrid()
        Dim saved = Thread.CurrentThread.CurrentCulture
        Try
            Thread.CurrentThread.CurrentCulture = New CultureInfo("el-GR")
            Dim grd = SimpleValueGrid.FromFile(path)
            Assert.Equal(2.5, grd.values(1, 0))
            grd.Save(path)
            grd = SimpleValueGrid.FromFile(path)
            ' (1032, 2023) is u = 2.7, w = 1.8 on the node lattice: 0.5 * 2.7^2 + 2.5 * 1.8 = 8.145.
            Assert.Equal(9.5, grd.GetValue(1032, 2023, InterpolationMethod.NearestNeighbor).Value, 9)
            Assert.Equal(8.25, grd.GetValue(1032, 2023, InterpolationMethod.Bilinear).Value, 9)
            Assert.Equal(8.145, grd.GetValue(1032, 2023, InterpolationMethod.Bicubic).Value, 9)
            Assert.False(grd.GetValue(999, 2023, InterpolationMethod.Bicubic).HasValue)
        Finally
            Thread.CurrentThread.CurrentCulture = saved
            File.Delete(path)
        End Try
    End Sub

    <Fact> Public Sub BilinearUsesTheNeighboursOfOneRowOrColumn()
        ' 5 x 5 cells of 10 m from (0, 0) holding 5 + 10 column + 100 row, the last column empty.
        Dim grd As New SimpleValueGrid(5, 5, 0, 0, 10)
        For r = 0 To 4
            For c = 0 To 3
                grd.values(r, c) = 5 + 10 * c + 100 * r
            Next
        Next
        ' Beside the first column's centres (row 1.7), beside the last full column (row 1.7) and
        ' above the top row's centres (column 1.7); none outside the grid.
        Assert.Equal(175, grd.GetValue(2, 22, InterpolationMethod.Bilinear).Value, 9)
        Assert.Equal(205, grd.GetValue(37, 22, InterpolationMethod.Bilinear).Value, 9)
        Assert.Equal(422, grd.GetValue(22, 48, InterpolationMethod.Bilinear).Value, 9)
        Assert.False(grd.GetValue(-5, 22, InterpolationMethod.Bilinear).HasValue)
    End Sub

    ' 5 x 5 cells of 10 m, zero but for 10 at the middle node (25, 25).
    Private Shared Function Peak() As SimpleValueGrid
        Dim grd As New SimpleValueGrid(5, 5, 0, 0, 10)
        For r = 0 To 4
            For c = 0 To 4
                grd.values(r, c) = If(r = 2 AndAlso c = 2, 10, 0)
            Next
        Next
        Return grd
    End Function

    <Fact> Public Sub ContourLevelClosesRoundPeak()
        Dim grd = Peak()
        Dim lines = grd.GetContours({5.0}, ContourCalculationNoDataBehavior.AsNull).Single()
        Dim ring = Assert.IsAssignableFrom(Of LineString)(lines.Single())
        Assert.True(ring.IsClosed)
        Assert.All(ring.Coordinates, Sub(p) Assert.Equal(5.0, p.Z))
        ' Halfway to the six nodes the diagonal split joins to the peak: a hexagon of 100 - 2 * 12.5.
        Dim polygon = grd.GetContourPolygon(5, ContourCalculationNoDataBehavior.AsNull).Single()
        Assert.Equal(75, polygon.Area, 9)
        Assert.Empty(grd.GetContours({20.0}, ContourCalculationNoDataBehavior.AsNull).Single())
        ' An empty corner cell is left out, or counts as the highest value (10) and gets a line of its own.
        grd.values(0, 0) = Nothing
        Assert.Single(grd.GetContours({5.0}, ContourCalculationNoDataBehavior.AsNull).Single())
        Assert.Equal(2, grd.GetContours({5.0}, ContourCalculationNoDataBehavior.AsMax).Single().Count)
    End Sub

    <Fact> Public Sub SectionFollowsLineWithGridValues()
        ' Every node holds its own x, so the section's Z is its X.
        Dim grd As New SimpleValueGrid(5, 5, 0, 0, 10)
        For r = 0 To 4
            For c = 0 To 4
                grd.values(r, c) = 5 + 10 * c
            Next
        Next
        Dim line = GeometryFactory.Default.CreateLineString({New Coordinate(40, 32), New Coordinate(10, 12)})
        Dim pieces = grd.GetSection(line)
        Assert.True(pieces.Count > 3)
        Assert.True(pieces.First().StartPoint.Coordinate.Equals2D(New Coordinate(40, 32)))
        Assert.True(pieces.Last().EndPoint.Coordinate.Equals2D(New Coordinate(10, 12)))
        For i = 0 To pieces.Count - 1
            Assert.All(pieces(i).Coordinates, Sub(p) Assert.Equal(p.X, p.Z, 9))
            If i > 0 Then Assert.True(pieces(i - 1).EndPoint.Coordinate.Distance(pieces(i).StartPoint.Coordinate) < 0.000001)
        Next
    End Sub

    <Fact> Public Sub FromGdalDatasetMatchesTextReader()
        Dim path = IO.Path.GetTempPath() & Guid.NewGuid().ToString("N") & ".asc"
        File.WriteAllLines(path, {"ncols 3", "nrows 2", "xllcorner 100", "yllcorner 200", "cellsize 5", "NODATA_value -9999", "1 2.5 3", "4 5 -9999"})
        Try
            Gdal.AllRegister()
            Dim fromText = SimpleValueGrid.FromFile(path)
            Using ds = Gdal.Open(path, Access.GA_ReadOnly)
                Dim grd = SimpleValueGrid.FromGdalDataset(ds)
                Assert.Equal({100.0, 200.0, 5.0, 3, 2}, {grd.xllCorner, grd.yllCorner, grd.cellSize, grd.ncols, grd.nrows})
                Assert.Equal(-9999, grd.NODATA_value)
                Assert.Equal(-9999, grd.values(0, 2))
                For r = 0 To 1
                    For c = 0 To 1
                        Assert.Equal(fromText.values(r, c), grd.values(r, c))
                    Next
                Next
            End Using
        Finally
            File.Delete(path)
        End Try
    End Sub
End Class
