Imports ProjNet.CoordinateSystems
Imports Sydevex.Maps.Grids
Imports Sydevex.Maps.Transforms

' SydevexMapsTransforms. Expected values come from PROJ's cs2cs (EPSG:2100, EPSG:4326, EPSG:4120,
' +proj=aeqd / +proj=tmerc on the Bessel ellipsoid for HATT and TM3).
Public Class TransformTests

    Private Shared Sub Near(expected As Double, actual As Double, tolerance As Double)
        Assert.True(Math.Abs(expected - actual) <= tolerance, $"expected {expected}, got {actual}")
    End Sub

    <Fact> Public Sub EgsaToWgsAndBack()
        ' (EGSA87 x, y) -> (lon, lat) by cs2cs EPSG:2100 EPSG:4326
        Dim cases = {({476000.0, 4202000.0}, {23.728466543, 37.967897223}), ({300000.0, 4500000.0}, {21.637011925, 40.629252962})}
        For Each c In cases
            Dim wgs = Predefined.Egsa2Wgs.MathTransform.Transform(c.Item1)
            Near(c.Item2(0), wgs(0), 0.0000001)
            Near(c.Item2(1), wgs(1), 0.0000001)
            Dim back = Predefined.Wgs2Egsa.MathTransform.Transform(wgs)
            ' ProjNET's geocentric-to-geodetic step is 4 mm off in latitude each way (PROJ's own 2D round
            ' trip, which drops the height, is 1.6 mm off).
            Near(c.Item1(0), back(0), 0.01)
            Near(c.Item1(1), back(1), 0.01)
        Next
    End Sub

    <Fact> Public Sub HattToTm3AndInverse()
        Dim t = CoordinateTransformationFactory.Create(Predefined.HattNOA, Predefined.Emp3Center)
        Dim tm3 = t.MathTransform.Transform(New Double() {1000, 2000})
        Near(200999.9, tm3(0), 0.005)
        Near(442666.317, tm3(1), 0.005)
        Dim hatt = t.MathTransform.Inverse().Transform(tm3)
        Near(1000, hatt(0), 0.005)
        Near(2000, hatt(1), 0.005)
    End Sub

    <Fact> Public Sub MapSheetHattToEgsaAndInverse()
        Dim sheet = FillaXartou.GetNamedHattFromEgsa({476000.0, 4202000.0})
        Assert.Equal("2", sheet.Id)
        Dim t = CoordinateTransformationFactory.Create(sheet, Predefined.GreekGrid)
        Dim egsa = t.MathTransform.Transform(New Double() {-20000, 20000})
        ' The sheet's polynomial stands for the EPSG:1891 datum shift to within a decimetre.
        Near(477053.643, egsa(0), 0.1)
        Near(4197898.932, egsa(1), 0.1)
        Dim hatt = CoordinateTransformationFactory.Create(Predefined.GreekGrid, sheet).MathTransform.Transform(egsa)
        Near(-20000, hatt(0), 0.005)
        Near(20000, hatt(1), 0.005)
    End Sub

    <Fact> Public Sub SystemWithGridAppliesAndRemovesItsGrid()
        ' Corrections of 100 cm east and 200 cm north everywhere in ITRF coordinates.
        Dim dx As New SimpleValueGrid(4, 4, 0, 1500000, 300000)
        Dim dy As New SimpleValueGrid(4, 4, 0, 1500000, 300000)
        For r = 0 To 3
            For c = 0 To 3
                dx.values(r, c) = 100
                dy.values(r, c) = 200
            Next
        Next
        Dim baseCS = CType(Predefined.GreekGrid, CoordinateSystem)
        Dim withGrid As New CoordinateSystemWithGrid(baseCS, Predefined.ITRF, dx, dy, Nothing)
        Dim removed = CoordinateTransformationFactory.Create(withGrid, baseCS).MathTransform.Transform(New Double() {476000, 4202000})
        Near(475999, removed(0), 0.000001)
        Near(4201998, removed(1), 0.000001)
        Dim applied = CoordinateTransformationFactory.Create(baseCS, withGrid).MathTransform.Transform(removed)
        Near(476000, applied(0), 0.000001)
        Near(4202000, applied(1), 0.000001)
        ' The HEPOS system shipped with the library goes through its (zero) grids and a 7-parameter shift.
        Dim hepos = Predefined.Hepos2Wgs.MathTransform.Transform(New Double() {476000, 4202000})
        Near(23.728466543, hepos(0), 0.00002)
        Near(37.967897223, hepos(1), 0.00002)
    End Sub

    <Fact> Public Sub GeographicCoordinateConversions()
        Dim saved = Thread.CurrentThread.CurrentCulture
        Try
            For Each culture In {"en-US", "el-GR"}
                Thread.CurrentThread.CurrentCulture = New CultureInfo(culture)
                ' 37°58'20.132" and -23°30'
                Dim noa As New GeographicCoordinate(37.5820132, GeographicCoordinate.GeographicCoordinateType.DDMMSSssssss)
                Near(37 + 58 / 60.0 + 20.132 / 3600, noa.GetValue(GeographicCoordinate.GeographicCoordinateType.DDdddddddddd), 0.000000001)
                Near(37.5820132, noa.GetValue(GeographicCoordinate.GeographicCoordinateType.DDMMSSssssss), 0.00000001)
                Dim west As New GeographicCoordinate(-23.3, GeographicCoordinate.GeographicCoordinateType.DDMMSSssssss)
                Near(-23.5 * Math.PI / 180, west.GetValue(GeographicCoordinate.GeographicCoordinateType.Rad), 0.000000000001)
                Near(-0.5, (west - New GeographicCoordinate(-23.0, GeographicCoordinate.GeographicCoordinateType.DDdddddddddd)).GetValue(GeographicCoordinate.GeographicCoordinateType.DDdddddddddd), 0.000000001)
                ' Back in DDMMSS form: a western angle, and 23°45'30" whose seconds don't read 29.99999.
                Near(-23.3, west.GetValue(GeographicCoordinate.GeographicCoordinateType.DDMMSSssssss), 0.00000001)
                Near(23.453, New GeographicCoordinate(23.453, GeographicCoordinate.GeographicCoordinateType.DDMMSSssssss).GetValue(GeographicCoordinate.GeographicCoordinateType.DDMMSSssssss), 0.00000001)
            Next
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub
End Class
