Imports NetTopologySuite.LinearReferencing
Imports NetTopologySuite.Operation.Linemerge

Partial Public Class SimpleValueGrid

    ''' <summary>
    ''' Cubic convolution (Catmull-Rom) over the 4x4 cell centres round the point; edge cells are
    ''' repeated at the borders. Nothing where the point's own cell has no value (or lies outside
    ''' the grid); where one of the 16 cells is empty, the bilinear value is given instead.
    ''' </summary>
    Private Function BicubicInterpolation(x As Double, y As Double) As Double?
        If Not GetValue(x, y).HasValue Then Return Nothing
        ' Position on the lattice of cell centres: column c0 + tc, row r0 + tr.
        Dim fc As Double = (x - xllCorner) / cellSize - 0.5
        Dim fr As Double = (y - yllCorner) / cellSize - 0.5
        Dim c0 As Integer = CInt(Math.Floor(fc))
        Dim r0 As Integer = CInt(Math.Floor(fr))
        Dim rowValues(3) As Double
        For i = 0 To 3
            Dim p(3) As Double
            For j = 0 To 3
                Dim v As Double? = values(Math.Max(0, Math.Min(nrows - 1, r0 - 1 + i)), Math.Max(0, Math.Min(ncols - 1, c0 - 1 + j)))
                If Not v.HasValue Then Return BilinearInterpolation(x, y)
                p(j) = v.Value
            Next
            rowValues(i) = CubicConvolution(p, fc - c0)
        Next
        Return CubicConvolution(rowValues, fr - r0)
    End Function

    ''' <summary>
    ''' The cubic through p(1) at t = 0 and p(2) at t = 1 with slopes (p(2) - p(0)) / 2 and
    ''' (p(3) - p(1)) / 2.
    ''' </summary>
    Private Shared Function CubicConvolution(p() As Double, t As Double) As Double
        Return p(1) + 0.5 * t * (p(2) - p(0) + t * (2 * p(0) - 5 * p(1) + 4 * p(2) - p(3) + t * (3 * (p(1) - p(2)) + p(3) - p(0))))
    End Function

    ''' <summary>
    ''' Contour lines of one level over the nodes xcoords x ycoords (the cell centres): each cell
    ''' between four nodes is split along its diagonal into two triangles, Intersect gives each
    ''' triangle's segment at the level, and the segments are joined into lines (closed rings where
    ''' a line closes). Empty cells make Intersect skip their triangles (AsNull), or count as the
    ''' highest value of the grid (AsMax), so that lines close round them.
    ''' </summary>
    Public Function GetContours(zlev As Double, xcoords() As Double, ycoords() As Double, NoDataBehavior As ContourCalculationNoDataBehavior) As List(Of IGeometry)
        Dim emptyValue As Double = NODATA_value
        If NoDataBehavior = ContourCalculationNoDataBehavior.AsMax Then
            emptyValue = Double.MinValue
            For Each v As Double? In values
                If v.HasValue AndAlso v.Value <> NODATA_value Then emptyValue = Math.Max(emptyValue, v.Value)
            Next
        End If
        Dim z = Function(r As Integer, c As Integer) As Double
                    Dim v As Double? = values(r, c)
                    If Not v.HasValue OrElse v.Value = NODATA_value Then Return emptyValue
                    Return v.Value
                End Function

        Dim factory As IGeometryFactory = GeometryFactory.Default
        Dim segments As New List(Of IGeometry)
        For r = 0 To ycoords.Length - 2
            For c = 0 To xcoords.Length - 2
                ' The lower triangle runs anticlockwise and the upper one clockwise, so an edge two
                ' triangles share is walked the same way in both and gives the same crossing point.
                Dim triangles = {
                    ({xcoords(c), xcoords(c + 1), xcoords(c + 1)}, {ycoords(r), ycoords(r), ycoords(r + 1)}, {z(r, c), z(r, c + 1), z(r + 1, c + 1)}),
                    ({xcoords(c), xcoords(c), xcoords(c + 1)}, {ycoords(r), ycoords(r + 1), ycoords(r + 1)}, {z(r, c), z(r + 1, c), z(r + 1, c + 1)})}
                For Each t In triangles
                    Dim seg() As Coordinate = Intersect(t.Item1, t.Item2, t.Item3, zlev)
                    If seg Is Nothing OrElse seg.Length < 2 Then Continue For
                    ' A crossing at a node takes the node's own coordinates, whichever edge found it.
                    For Each p In seg
                        For k = 0 To 2
                            If Math.Abs(p.X - t.Item1(k)) < cellSize * 0.000000001 AndAlso Math.Abs(p.Y - t.Item2(k)) < cellSize * 0.000000001 Then
                                p.X = t.Item1(k)
                                p.Y = t.Item2(k)
                            End If
                        Next
                    Next
                    If Not seg(0).Equals2D(seg(1)) Then segments.Add(factory.CreateLineString(seg))
                Next
            Next
        Next

        Dim merger As New LineMerger
        merger.Add(segments)
        Return merger.GetMergedLineStrings().ToList
    End Function

    ''' <summary>
    ''' The profile of the grid along a line: the line is cut by the triangles of the cell centres
    ''' (two per cell, as in GetContours), each piece takes its Z from its triangle's plane, and the
    ''' pieces come in order along the line, each pointing the line's way. Cells next to an empty
    ''' cell give no piece.
    ''' </summary>
    Public Function GetSection(line As ILineString) As List(Of ILineString)
        Dim indexed As New LengthIndexedLine(line)
        Dim lineEnv As Envelope = line.EnvelopeInternal
        Dim node = Function(r As Integer, c As Integer) As Coordinate
                       Dim v As Double? = values(r, c)
                       If Not v.HasValue OrElse v.Value = NODATA_value Then Return Nothing
                       Dim p As Coordinate = GetCoords(r, c)
                       p.Z = v.Value
                       Return p
                   End Function

        Dim pieces As New List(Of Tuple(Of Double, ILineString))
        Dim seen As New HashSet(Of String)
        For r = 0 To nrows - 2
            For c = 0 To ncols - 2
                Dim p00 = node(r, c), p01 = node(r, c + 1), p11 = node(r + 1, c + 1), p10 = node(r + 1, c)
                If p00 Is Nothing OrElse p01 Is Nothing OrElse p11 Is Nothing OrElse p10 Is Nothing Then Continue For
                If Not lineEnv.Intersects(New Envelope(p00.X, p11.X, p00.Y, p11.Y)) Then Continue For
                For Each tri In {({p00, p01, p11}), ({p00, p11, p10})}
                    Dim pts() As Coordinate = Intersect(tri(0), tri(1), tri(2), line)
                    If pts Is Nothing Then Continue For
                    Dim from As Double = indexed.Project(pts(0))
                    Dim [to] As Double = indexed.Project(pts(pts.Length - 1))
                    If from > [to] Then
                        Array.Reverse(pts)
                        Dim s = from : from = [to] : [to] = s
                    End If
                    ' A stretch running along a triangle edge is found by both triangles: keep one.
                    If Not seen.Add(String.Join(";", pts.Select(Function(p) p.X.ToString("R") & "," & p.Y.ToString("R")))) Then Continue For
                    pieces.Add(Tuple.Create(from, line.Factory.CreateLineString(pts)))
                Next
            Next
        Next
        Return pieces.OrderBy(Function(p) p.Item1).Select(Function(p) p.Item2).ToList
    End Function
End Class
