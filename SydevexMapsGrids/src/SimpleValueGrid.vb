' Holds a grid of nullable doubles in which Nothing marks a missing cell, and moves it to and from
' an ASCII-grid text layout, a binary layout with the same header, and band 1 of a GDAL dataset.
' The file readers fill the top data line into row nrows-1 and work downward, the writers emit
' rows in the same top-first order, and the GDAL reader flips rows the same way, so row 0 is
' always the southernmost row. NODATA_value is the sentinel that the readers turn into Nothing and
' the writers turn back into a number. Point sampling goes through GetValue with an interpolation
' method: the bilinear and triangular paths both start from the 2x2 block chosen by
' Get4NearestNeighbors, and the triangular path evaluates a plane with PointZFrom3Points. For
' contours, the interval overload builds a list of levels and passes it to the level-list
' overload, which computes cell-centre coordinates once and calls a per-level overload for each
' level.
Imports System.IO
Imports System.Globalization
Imports Sydevex.Maps.Grids.Generic
Imports GeoAPI.Geometries
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.Operation.Polygonize

Partial Public Class SimpleValueGrid
    Inherits Grid(Of Double?)

    ''' <summary>
    ''' The file readers turn any cell equal to this value into Nothing, and both Save overloads
    ''' write it back in place of Nothing; GetContours and the triangle Intersect also compare
    ''' against it, and it stays -9999 unless a constructor or reader sets it.
    ''' </summary>
    Public Property NODATA_value As Double = -9999

    ''' <summary>
    ''' Values are sized (rows, columns), so every access in this class is values(row, column).
    ''' </summary>
    Public Sub New(ncols As Integer, nrows As Integer, xllCorner As Double, yllcorner As Double, cellSize As Double, nodatavalue As Double)
        MyBase.New(ncols, nrows, xllCorner, yllcorner, cellSize)
        Me.NODATA_value = nodatavalue
        ReDim values(nrows - 1, ncols - 1)
    End Sub

    Public Sub New(ncols As Integer, nrows As Integer, xllCorner As Double, yllcorner As Double, cellSize As Double)
        MyBase.New(ncols, nrows, xllCorner, yllcorner, cellSize)
        ReDim values(nrows - 1, ncols - 1)
    End Sub

    Public Sub New(Env As Envelope, cellSize As Double)
        MyBase.New(Env, cellSize)
    End Sub

    Public Sub New(Env As Envelope, cellSize As Double, noDataValue As Double)
        MyBase.New(Env, cellSize)
        Me.NODATA_value = noDataValue
    End Sub

    ''' <summary>
    ''' A missing file raises FileNotFoundException before any reading starts; any failure during
    ''' parsing is replaced by a plain Exception("Could not read file") without the original
    ''' exception attached.
    ''' </summary>
    Public Shared Function FromFile(FileName As String) As SimpleValueGrid
        If Not File.Exists(FileName) Then
            Throw New FileNotFoundException
        End If
        Try
            Using fs As New StreamReader(FileName)
                Dim grd = SimpleValueGrid.FromFile(fs)
                fs.Close()
                Return grd
            End Using
        Catch ex As Exception
            Throw New Exception("Could not read file")
        End Try
    End Function

    ''' <summary>
    ''' Expects five header lines in the fixed order ncols, nrows, xllcorner, yllcorner, cellsize,
    ''' and takes only the last non-empty token of each, so the key words themselves are never
    ''' checked. A NODATA_value line may come on any later line and only affects cells parsed after
    ''' it.
    ''' </summary>
    Public Shared Function FromFile(fs As TextReader) As SimpleValueGrid
        Dim strSpl() As String
        strSpl = fs.ReadLine.Split(" "c)
        ' A line such as "ncols   10" splits into "ncols", "", "", "10"; dropping the empty tokens
        ' and taking Last gives "10".
        Dim ncols As String = strSpl.Where(Function(x) x <> "").Last
        strSpl = fs.ReadLine.Split(" "c)
        Dim nrows As String = strSpl.Where(Function(x) x <> "").Last
        strSpl = fs.ReadLine.Split(" "c)
        Dim xll As Double = Double.Parse(strSpl.Where(Function(x) x <> "").Last, CultureInfo.InvariantCulture)
        strSpl = fs.ReadLine.Split(" "c)
        Dim yll As Double = Double.Parse(strSpl.Where(Function(x) x <> "").Last, CultureInfo.InvariantCulture)
        strSpl = fs.ReadLine.Split(" "c)
        Dim cellsize As Double = Double.Parse(strSpl.Where(Function(x) x <> "").Last, CultureInfo.InvariantCulture)

        Dim grd As New SimpleValueGrid(CInt(ncols), CInt(nrows), xll, yll, cellsize)

        ' nrows is still a String here, and VB converts it for the subtraction; with nrows "3",
        ' the first data line fills row 2 and the third fills row 0.
        Dim curRow = CInt(nrows - 1)
        While fs.Peek <> -1
            Dim strLine As String = fs.ReadLine
            If strLine.Contains("NODATA_value") Then
                ' This line is split without dropping empty tokens, so the value must be its last
                ' token with no trailing space.
                grd.NODATA_value = Double.Parse(strLine.Split(" "c).Last, CultureInfo.InvariantCulture)
            Else
                Dim strVls() As String = strLine.Split(" "c)

                Dim cells() As String = strVls.Where(Function(x) x <> "").ToArray

                ' The token position gives the column, so each data line must carry at most ncols
                ' values.
                For index = 0 To cells.Length - 1
                    Dim cell As Double = Double.Parse(cells(index), CultureInfo.InvariantCulture)
                    ' The match must be exact; any cell equal to the sentinel becomes Nothing, and
                    ' every other value is stored as read.
                    If cell = grd.NODATA_value Then
                        grd.values(curRow, index) = Nothing
                    Else
                        grd.values(curRow, index) = cell
                    End If
                Next
                curRow -= 1
            End If
        End While

        Return grd
    End Function

    ''' <summary>
    ''' Reads an Int32 ncols and an Int32 nrows, then the doubles xll, yll, cellsize and
    ''' NODATA_value, then ncols*nrows doubles with the top row first, which is exactly what
    ''' Save(BinaryWriter) writes. The caller keeps ownership of the reader.
    ''' </summary>
    Public Shared Function FromFile(fs As BinaryReader) As SimpleValueGrid
        Dim ncols As Integer
        Dim nrows As Integer
        Dim xll, yll, cellSize As Double
        Try
            ncols = fs.ReadInt32
            nrows = fs.ReadInt32
            xll = fs.ReadDouble
            yll = fs.ReadDouble
            cellSize = fs.ReadDouble
            Dim res As New SimpleValueGrid(ncols, nrows, xll, yll, cellSize)
            res.NODATA_value = fs.ReadDouble

            For row As Integer = nrows - 1 To 0 Step -1
                For col As Integer = 0 To ncols - 1
                    Dim dblVal As Double = fs.ReadDouble
                    ' Unlike in the text reader, the sentinel is known before any cell is read.
                    If dblVal <> res.NODATA_value Then
                        res.values(row, col) = dblVal
                    Else
                        res.values(row, col) = Nothing
                    End If
                Next
            Next
            Return res
        Catch ex As Exception
            Throw New Exception("Could not read file")
        End Try
    End Function

    ''' <summary>
    ''' Uses geotransform entries 0 and 3 as the top-left corner, 1 as the pixel width and 5 as the
    ''' pixel height (negative for north-up images); entries 2 and 4 are not read. Cells are copied
    ''' as read, so cells holding the band's no-data value stay numbers rather than becoming
    ''' Nothing.
    ''' </summary>
    Public Shared Function FromGdalDataset(image As OSGeo.GDAL.Dataset, Optional SubEnvelope As Envelope = Nothing) As SimpleValueGrid
        Dim imgBand As OSGeo.GDAL.Band = image.GetRasterBand(1)
        Dim nodataval As Double
        With imgBand
            Dim hasNDV As Integer = 0
            ' The hasNDV flag is filled but never checked, so nodataval is used whatever GDAL
            ' reports.
            .GetNoDataValue(nodataval, hasNDV)
        End With
        Dim transform(5) As Double 'holder for transform values
        image.GetGeoTransform(transform) 'transform values populated here

        Dim xoff As Double = transform(0)
        Dim yoff As Double = transform(3)
        Dim XScale As Double = transform(1)
        Dim YScale As Double = transform(5)

        Dim cellsize As Double
        ' Absolute values are compared because YScale is normally negative; pixels must be square
        ' to within 0.001.
        If (Math.Abs(Math.Abs(XScale) - Math.Abs(YScale)) > 0.001) Then
            Throw New Exception("different X and Y scales are not supported")
        Else
            ' cellsize takes the sign of XScale.
            cellsize = XScale
        End If

        ' When no SubEnvelope is given, endColumn is not set; only nCols (the full width) is used
        ' after this point.
        Dim startColumn, endColumn, startRow, EndRow As Integer
        Dim nCols, nRows As Integer
        If SubEnvelope Is Nothing Then
            nRows = imgBand.YSize
            nCols = imgBand.XSize
            startRow = 0
            EndRow = nRows - 1
            startColumn = 0
        Else
            'start column = SubEnvelope.MinX - ImageEnv.MinX / CellSize
            startColumn = Math.Max(0, Math.Floor((SubEnvelope.MinX - xoff) / XScale) - 1)
            'end column = SubEnvelope.MaxX - ImageEnv.MinX / CellSize
            endColumn = Math.Min(Math.Ceiling((SubEnvelope.MaxX - xoff) / XScale) - 1, imgBand.XSize - 1)
            'start row = ImageEnv.MaxY - Subenvelope.MaxY / CellSize
            startRow = Math.Max(0, Math.Floor((yoff - SubEnvelope.MaxY) / -YScale) - 1)
            'end row = ImageEnv.MaxY - Subenvelope.MinY / CellSize
            EndRow = Math.Min(Math.Ceiling((yoff - SubEnvelope.MinY) / -YScale) - 1, imgBand.YSize - 1)
            'get no of rows and no of columns for the SubEnvelope
            nRows = EndRow - startRow + 1
            ' The column range is widened by one cell on the low side and then clamped to the
            ' image, and the row range is handled the same way. Example: xoff 1000, XScale 10,
            ' MinX 1035, MaxX 1072 gives startColumn floor(3.5)-1 = 2 and endColumn ceil(7.2)-1 =
            ' 7, so nCols is 6. For rows, (yoff - Y) / -YScale is the distance down from the top
            ' edge.
            nCols = endColumn - startColumn + 1
        End If

        'define values
        Dim values() As Double
        ' One flat buffer that receives the window row by row, top row first, with nCols values
        ' per row.
        ReDim values(nCols * nRows - 1)
        'Read the data
        imgBand.ReadRaster(startColumn, startRow, nCols, nRows, values, nCols, nRows, 0, 0)

        ' The lower-left corner is the left edge of startColumn and the bottom edge of EndRow.
        ' Example: yoff 5000, cellsize 10, EndRow 9 gives yllcorner 4900.
        Dim grd As New SimpleValueGrid(nCols, nRows, xoff + startColumn * cellsize, yoff - (EndRow + 1) * cellsize, cellsize)
        grd.NODATA_value = nodataval

        For row = 0 To nRows - 1
            For column = 0 To nCols - 1
                ' Flips the rows so that grid row 0 takes the bottom buffer row. Example: with
                ' nRows 3 and nCols 4, grid cell (0, 1) reads buffer index 2*4+1 = 9.
                grd.values(row, column) = values(CellIndex(nRows - 1 - row, column, nCols))
            Next
        Next
        Return grd
    End Function

    ''' <summary>
    ''' Flat row-major index row*XSize+col; XSize is a Double, so CInt converts the product.
    ''' </summary>
    Private Shared Function CellIndex(row As Integer, col As Integer, XSize As Double) As Integer
        Return CInt(row * XSize + col)
    End Function

    ''' <summary>
    ''' Writes the header with NODATA_value as the sixth line, then the rows top first with Nothing
    ''' written as NODATA_value. Invariant culture keeps the file readable by FromFile(TextReader).
    ''' </summary>
    Public Overloads Sub Save(FileName As String)
        Dim fs As New StreamWriter(FileName)
        fs.WriteLine(String.Format(CultureInfo.InvariantCulture, "ncols {0}", Me.ncols))
        fs.WriteLine(String.Format(CultureInfo.InvariantCulture, "nrows {0}", Me.nrows))
        fs.WriteLine(String.Format(CultureInfo.InvariantCulture, "xllcorner {0}", Me.xllCorner))
        fs.WriteLine(String.Format(CultureInfo.InvariantCulture, "yllcorner {0}", Me.yllCorner))
        fs.WriteLine(String.Format(CultureInfo.InvariantCulture, "cellsize {0}", Me.cellSize))
        fs.WriteLine(String.Format(CultureInfo.InvariantCulture, "NODATA_value {0}", Me.NODATA_value))

        For row As Integer = Me.nrows - 1 To 0 Step -1
            Dim strVls(Me.ncols - 1) As Double
            For col As Integer = 0 To Me.ncols - 1
                ' If(nullable, fallback) yields the stored value, or NODATA_value when the cell is
                ' Nothing.
                strVls(col) = If(Me.values(row, col), Me.NODATA_value)
            Next
            fs.WriteLine(String.Join(" ", strVls.Select(Function(v) v.ToString(CultureInfo.InvariantCulture))))
        Next

        fs.Close()
    End Sub


    ''' <summary>
    ''' Binary counterpart of FromFile(BinaryReader), field for field and row for row; the writer is
    ''' neither flushed nor closed here.
    ''' </summary>
    Public Overloads Sub Save(fs As BinaryWriter)
        fs.Write(Me.ncols)
        fs.Write(Me.nrows)
        fs.Write(Me.xllCorner)
        fs.Write(Me.yllCorner)
        fs.Write(Me.cellSize)
        fs.Write(Me.NODATA_value)

        'Write the data
        For row As Integer = Me.nrows - 1 To 0 Step -1
            For col As Integer = 0 To Me.ncols - 1
                fs.Write(If(Me.values(row, col), Me.NODATA_value))
            Next
        Next
    End Sub

    ''' <summary>
    ''' The base Merge result is rewrapped so callers keep the SimpleValueGrid members; the new grid
    ''' shares mgr's values array and keeps the default NODATA_value rather than either input's
    ''' value.
    ''' </summary>
    Public Overloads Function Merge(grd As SimpleValueGrid) As SimpleValueGrid
        Dim mgr = MyBase.Merge(grd)
        Return New SimpleValueGrid(mgr.ncols, mgr.nrows, mgr.xllCorner, mgr.yllCorner, mgr.cellSize) With {.values = mgr.values}
    End Function

    ''' <summary>
    ''' Returns the cells in a square window of radius expand around (i, j), leaving out (i, j)
    ''' itself, each paired with its coordinates. Example: i = 0, j = 0, expand = 1 clamps the
    ''' window to rows 0..1 and columns 0..1 and yields three cells.
    ''' </summary>
    Private Function GetNeighbors(i As Integer, j As Integer, expand As Integer) As IEnumerable(Of GridValue(Of Double?))
        Dim Rfrom As Integer = Math.Max(i - expand, 0)
        Dim Rto As Integer = Math.Min(i + expand, Me.nrows - expand)
        Dim Cfrom As Integer = Math.Max(j - expand, 0)
        Dim Cto As Integer = Math.Min(j + expand, Me.ncols - expand)

        Dim res As New List(Of GridValue(Of Double?))

        For r As Integer = Rfrom To Rto
            For c As Integer = Cfrom To Cto
                If Not r = i Or Not c = j Then
                    Dim gv As New GridValue(Of Double?)(Me.GetCoords(r, c), Me.values(r, c), Me)
                    res.Add(gv)
                End If
            Next
        Next
        Return res
    End Function

    ''' <summary>
    ''' NearestNeighbor uses the base GetValue(X, Y); an enum value not listed here returns Nothing.
    ''' </summary>
    Public Overloads Function GetValue(X As Double, Y As Double, interpolationMethod As InterpolationMethod) As Double?
        Select Case interpolationMethod
            Case InterpolationMethod.NearestNeighbor
                Return GetValue(X, Y)
            Case InterpolationMethod.Bilinear
                Return BilinearInterpolation(X, Y)
            Case InterpolationMethod.Bicubic
                Return BicubicInterpolation(X, Y)
            Case InterpolationMethod.TriangularLLUR
                Return TriangularInterpolation(X, Y, False)
            Case InterpolationMethod.TriangularULLR
                Return TriangularInterpolation(X, Y, True)
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Calculates the polygons that are formed by the contour lines of the given z level.
    ''' </summary>
    ''' <param name="zlev">The z-level/value of the polygon to calculate</param>
    ''' <returns>A list of the polygons formed by the contour lines of the given z level</returns>
    Public Function GetContourPolygon(zlev As Double, NoDataBehavior As ContourCalculationNoDataBehavior) As List(Of IGeometry)
        ' Pads the copy with one empty cell on every side and moves the origin back by one cell so
        ' that coordinates still line up; the padding cells stay Nothing, so every original cell
        ' has a neighbour on each side.
        Dim cgrid As New SimpleValueGrid(Me.ncols + 2, Me.nrows + 2, Me.xllCorner - Me.cellSize, Me.yllCorner - Me.cellSize, Me.cellSize)
        'Copy the current grid to this new grid
        For row = 0 To Me.nrows - 1
            For column = 0 To Me.ncols - 1
                cgrid.values(row + 1, column + 1) = Me.values(row, column)
            Next
        Next
        'calculate contour
        Dim LineString = cgrid.GetContours(New Double() {zlev}, NoDataBehavior).First

        'Polygonize the contour
        Dim pg As New Polygonizer
        ' The single level's list of contour geometries is added as one collection, and the
        ' Polygonizer forms polygons from the rings that this linework closes.
        pg.Add(LineString)
        Dim res = pg.GetPolygons.ToList
        Return res
    End Function

    ''' <summary>
    ''' Levels are the multiples of Interval that lie between the grid's smallest and largest valid
    ''' values. Example: values from 3.2 to 17.9 with Interval 5 snap to 5 and 15 and give the
    ''' levels 5, 10 and 15, and the per-level results are flattened into one list.
    ''' </summary>
    Public Function GetContours(Interval As Double, NoDataBehavior As ContourCalculationNoDataBehavior) As List(Of IGeometry)

        'Get minimum and maximum values from the grid
        Dim minvalue As Double = Double.MaxValue
        ' If no cell is valid, the bounds stay at MaxValue and MinValue, the first level is
        ' already greater than maxvalue, and the result is an empty list.
        Dim maxvalue As Double = Double.MinValue
        For i = 0 To Me.nrows - 1
            For j = 0 To Me.ncols - 1
                If Me.values(i, j).HasValue Then
                    If Not Me.values(i, j) = NODATA_value Then
                        minvalue = Math.Min(minvalue, Me.values(i, j).Value)
                        maxvalue = Math.Max(maxvalue, Me.values(i, j).Value)
                    End If
                End If

            Next
        Next
        ' Ceiling and Floor keep every level inside the data range, so no level lies outside the
        ' values.
        minvalue = Math.Ceiling(minvalue / Interval) * Interval
        maxvalue = Math.Floor(maxvalue / Interval) * Interval

        'Create the list of zlevs for contour calculation
        Dim current As Double = minvalue
        Dim zlevs As New List(Of Double)
        ' The test is inclusive, so a level equal to maxvalue is kept.
        While Not current > maxvalue
            zlevs.Add(current)
            current += Interval
        End While

        Return GetContours(zlevs, NoDataBehavior).SelectMany(Function(x) x).ToList
    End Function

    ''' <summary>
    ''' Cell-centre coordinates are computed once and shared by all levels; the outer list follows
    ''' the order of zlevs. Example: MinX 100 and cellSize 10 give xcoords 105, 115, and so on.
    ''' </summary>
    Public Function GetContours(zlevs As IEnumerable(Of Double), NoDataBehavior As ContourCalculationNoDataBehavior) As List(Of List(Of IGeometry))
        'Create the list of X,Y coords
        Dim xcoords(Me.ncols - 1) As Double
        Dim ycoords(Me.nrows - 1) As Double

        'The first cell X coordinate is the middle of the most left cell, so include a half cell in the envelope
        For col = 0 To Me.ncols - 1
            xcoords(col) = (Me.Envelope.MinX + Me.cellSize * col + Me.cellSize / 2)
        Next

        'The first cell Y coordinate is the middle of the lowest cell, so include a half cell in the envelope
        For row = 0 To Me.nrows - 1
            ycoords(row) = (Me.Envelope.MinY + Me.cellSize * row + Me.cellSize / 2)
        Next

        Dim res As New List(Of List(Of IGeometry))
        For Each zlev As Double In zlevs
            res.Add(Me.GetContours(zlev, xcoords, ycoords, NoDataBehavior))
        Next
        Return res
    End Function

    ''' <summary>
    ''' Returns the two points where a level crosses a triangle, or Nothing. Each edge A to B that
    ''' brackets the level gets a point at t = (z - zA) / (zB - zA). Example: zz = 0, 10, 20 at
    ''' level 5 gives the midpoint of edge 0-1 and, on edge 2-0, t = (5-20) / -20 = 0.75.
    ''' </summary>
    Private Function Intersect(xx() As Double, yy() As Double, zz() As Double, zlevel As Double) As Coordinate()
        Dim res As New List(Of Coordinate)
        Dim zvMin As Double = Math.Min(zz(0), Math.Min(zz(1), zz(2)))
        Dim zvMax As Double = Math.Max(zz(0), Math.Max(zz(1), zz(2)))
        'if the value is outside the range of the triangle
        If zlevel < zvMin Then Return Nothing
        If zlevel > zvMax Then Return Nothing

        ' A triangle touching any cell equal to NODATA_value yields no segment.
        If zz.Count(Function(x) x = NODATA_value) >= 1 Then
            Return Nothing
        Else
            For AIndex = 0 To 2
                Dim BIndex As Integer = If(AIndex = 2, 0, AIndex + 1)
                zvMin = Math.Min(zz(AIndex), zz(BIndex))
                zvMax = Math.Max(zz(AIndex), zz(BIndex))
                ' The half-open test counts a level that equals a vertex value only on the edge
                ' where that vertex is the higher end.
                If zlevel > zvMin AndAlso zlevel <= zvMax Then
                    Dim dz As Double = zz(BIndex) - zz(AIndex)
                    Dim zdiff As Double = (zlevel - zz(AIndex)) / dz
                    If zdiff > 0 Then
                        Dim dx As Double = xx(BIndex) - xx(AIndex)
                        Dim dy As Double = yy(BIndex) - yy(AIndex)
                        Dim ipc As New CoordinateZ
                        ipc.X = xx(AIndex) + zdiff * dx
                        ipc.Y = yy(AIndex) + zdiff * dy
                        ipc.Z = zlevel
                        res.Add(ipc)
                    End If
                End If
            Next

            ' Only an exact pair of crossings forms a segment; one or three crossings return
            ' Nothing.
            If res.Count >= 3 Then
                Return Nothing
            ElseIf res.Count = 1 Then
                Return Nothing
            Else
                Return res.ToArray
            End If

        End If

    End Function

    ''' <summary>
    ''' Builds a new grid over the envelope at the new cell size and samples each cell at the
    ''' coordinates from GetCoords; the result keeps the default NODATA_value.
    ''' </summary>
    Public Shadows Function GetSubGrid(envelope As Envelope, interpolatedCellsize As Double, interpolationMethod As InterpolationMethod) As SimpleValueGrid
        Dim res As New SimpleValueGrid(envelope, interpolatedCellsize)
        For row = 0 To res.nrows - 1
            For column = 0 To res.ncols - 1
                Dim pc = res.GetCoords(row, column)
                res.values(row, column) = Me.GetValue(pc.X, pc.Y, interpolationMethod)
            Next
        Next
        Return res
    End Function

    ''' <summary>
    ''' Interpolates along X on the lower and upper rows of the 2x2 block, then along Y between
    ''' those two results. When one value of a pair is Nothing, the other is used unweighted.
    ''' Example: neighbours at x 105 and 115 holding 10 and 20 give, at X 108, 0.7*10 + 0.3*20 = 13.
    ''' </summary>
    Private Function BilinearInterpolation(X As Double, Y As Double) As Double?
        ' Outside the grid the result is empty.
        If Not Envelope.Contains(X, Y) Then Return Nothing
        Dim NearestCells = From neighbor In Get4NearestNeighbors(X, Y) Where Me.values(neighbor.Row, neighbor.Column).HasValue

        If Not NearestCells.Any Then
            Return Nothing
        End If
        ' The corners come from the bounds of the cells that have values, so a diagonal corner may
        ' still be Nothing, which the branches below handle.
        Dim YStart = NearestCells.Min(Function(n) n.Row)
        Dim XStart = NearestCells.Min(Function(n) n.Column)
        Dim pcStart = GetCoords(YStart, XStart)

        Dim YEnd = NearestCells.Max(Function(n) n.Row)
        Dim XEnd = NearestCells.Max(Function(n) n.Column)
        Dim pcEnd = GetCoords(YEnd, XEnd)

        Dim zStartStart As Double? = Me.values(YStart, XStart)
        Dim zStartEnd As Double? = Me.values(YEnd, XStart)
        Dim zEndStart As Double? = Me.values(YStart, XEnd)
        Dim zEndEnd As Double? = Me.values(YEnd, XEnd)

        Dim distX As Double

        Dim bottomZvalue As Double?
        Dim TopZValue As Double?
        Dim zvalue As Double?

        ' Zero width happens when clamping at a grid edge collapses the two columns into one.
        If Not pcEnd.X - pcStart.X = 0 Then
            If Not zStartStart.HasValue And Not zEndStart.HasValue Then
                bottomZvalue = Nothing
            ElseIf zStartStart.HasValue And Not zEndStart.HasValue Then
                bottomZvalue = zStartStart
            ElseIf zEndStart.HasValue And Not zStartStart.HasValue Then
                bottomZvalue = zEndStart
            Else
                ' Interpolate horizontally 
                distX = (pcEnd.X - X) / (pcEnd.X - pcStart.X)
                Dim Zb3Part As Double? = distX * zStartStart
                distX = (X - pcStart.X) / (pcEnd.X - pcStart.X)
                Dim Zb4Part As Double? = distX * zEndStart
                bottomZvalue = Zb3Part + Zb4Part
            End If

            If Not zStartEnd.HasValue And Not zEndEnd.HasValue Then
                TopZValue = Nothing
            ElseIf zEndEnd.HasValue And Not zStartEnd.HasValue Then
                TopZValue = zEndEnd
            ElseIf Not zEndEnd.HasValue And zStartEnd.HasValue Then
                TopZValue = zStartEnd
            Else
                ' Interpolate horizontally 
                distX = (pcEnd.X - X) / (pcEnd.X - pcStart.X)
                Dim Zb3Part As Double? = distX * zStartEnd
                distX = (X - pcStart.X) / (pcEnd.X - pcStart.X)
                Dim Zb4Part As Double? = distX * zEndEnd
                TopZValue = Zb3Part + Zb4Part
            End If

        Else
            ' The neighbours share one column (e.g. at the grid's left or right edge): each row
            ' takes its own cell.
            bottomZvalue = zStartStart
            TopZValue = zStartEnd
        End If
        ' When both row values are Nothing, the Else branch runs and nullable arithmetic makes the
        ' result Nothing.
        If Not pcEnd.Y - pcStart.Y = 0 Then
            If bottomZvalue.HasValue And Not TopZValue.HasValue Then
                zvalue = bottomZvalue
            ElseIf Not bottomZvalue.HasValue And TopZValue.HasValue Then
                zvalue = TopZValue
            Else
                ' Interpolate vertically 
                Dim distY As Double = (pcEnd.Y - Y) / (pcEnd.Y - pcStart.Y)
                Dim Zb3Part As Double? = distY * bottomZvalue
                distY = (Y - pcStart.Y) / (pcEnd.Y - pcStart.Y)
                Dim Zb4Part As Double? = distY * TopZValue
                zvalue = Zb3Part + Zb4Part

            End If

        Else
            ' The neighbours share one row: the horizontal value is the result.
            zvalue = bottomZvalue
        End If
        Return zvalue
    End Function

    ''' <summary>
    ''' Starts from the cell that GetAddress returns and uses the signs of the offset from that
    ''' cell's centre to pick the other three cells of the 2x2 block around the point; a positive dy
    ''' is taken to mean row+1. Example: a point north-east of the centre of (4, 7) gives (4, 7),
    ''' (5, 7), (5, 8) and (4, 8).
    ''' </summary>
    Private Function Get4NearestNeighbors(x As Double, y As Double) As GridAddress()
        Dim result(3) As GridAddress

        Dim address As GridAddress = GetAddress(x, y) 'Address returns the closest Cell Row and Column according to  X,Y which to be interpolate


        Dim row As Integer = address.Row
        Dim column As Integer = address.Column
        Dim pCloseCell As Coordinate = GetCoords(row, column)  'Now get the point of Closest Cell according to its Row and column
        Dim dx As Double = x - pCloseCell.X  ' Getting  the X difference between Point and Closest cell
        Dim dy As Double = y - pCloseCell.Y  'Do same with Y this is  to check whether the input point lies in which quadrant (NE_NW_SE_SW)

        'Define each neighbor  with its GridAddress
        Dim nbr As New GridAddress(row, column)
        Dim nbr1 As New GridAddress
        Dim nbr2 As New GridAddress
        Dim nbr3 As New GridAddress

        'Set 4 neighbor Gridaddress according to quadrant
        If (dx >= 0) And (dy >= 0) Then
            nbr1 = New GridAddress(row + 1, column)
            nbr2 = New GridAddress(row + 1, column + 1)
            nbr3 = New GridAddress(row, column + 1)

        ElseIf (dx >= 0) And (dy < 0) Then
            nbr1 = New GridAddress(row, column + 1)
            nbr2 = New GridAddress(row - 1, column + 1)
            nbr3 = New GridAddress(row - 1, column)

        ElseIf (dx < 0) And (dy < 0) Then
            nbr1 = New GridAddress(row - 1, column)
            nbr2 = New GridAddress(row - 1, column - 1)
            nbr3 = New GridAddress(row, column - 1)

        ElseIf (dx < 0) And (dy >= 0) Then
            nbr1 = New GridAddress(row, column - 1)
            nbr2 = New GridAddress(row + 1, column - 1)
            nbr3 = New GridAddress(row + 1, column)

        End If

        result(0) = nbr
        result(1) = nbr1
        result(2) = nbr2
        result(3) = nbr3

        ' Clamping at the grid edges can repeat an address, which collapses the block to a line or
        ' a single cell.
        For i = 0 To result.Length - 1
            If result(i).Row < 0 Then result(i).Row = 0
            If result(i).Row > Me.nrows - 1 Then result(i).Row = Me.nrows - 1
            If result(i).Column < 0 Then result(i).Column = 0
            If result(i).Column > Me.ncols - 1 Then result(i).Column = Me.ncols - 1
        Next
        Return result
    End Function

    ''' <summary>
    ''' Takes the block's corners p1 (low row, low column), p2 (low row, high column), p3 (high row,
    ''' high column) and p4 (high row, low column), splits the square along one diagonal, and
    ''' evaluates the plane of the triangle that holds the point. .Value throws when a corner cell
    ''' is Nothing.
    ''' </summary>
    Private Function TriangularInterpolation(x As Double, y As Double, DirectionULLR As Boolean) As Double?
        Dim cells() As GridAddress = Me.Get4NearestNeighbors(x, y)
        Dim r1 As Integer = cells.Min(Function(p) p.Row)
        Dim c1 As Integer = cells.Min(Function(p) p.Column)
        Dim p1 As Coordinate = Me.GetCoords(r1, c1)
        p1.Z = Me.GetValue(r1, c1).Value

        Dim r2 As Integer = cells.Min(Function(p) p.Row)
        Dim c2 As Integer = cells.Max(Function(p) p.Column)
        Dim p2 As Coordinate = Me.GetCoords(r2, c2)
        p2.Z = Me.GetValue(r2, c2).Value

        Dim r3 As Integer = cells.Max(Function(p) p.Row)
        Dim c3 As Integer = cells.Max(Function(p) p.Column)
        Dim p3 As Coordinate = Me.GetCoords(r3, c3)
        p3.Z = Me.GetValue(r3, c3).Value

        Dim r4 As Integer = cells.Max(Function(p) p.Row)
        Dim c4 As Integer = cells.Min(Function(p) p.Column)
        Dim p4 As Coordinate = Me.GetCoords(r4, c4)
        p4.Z = Me.GetValue(r4, c4).Value

        Dim P1P2P3() As Coordinate
        Dim P3P4P1() As Coordinate

        ' ULLR splits along p2-p4 into triangles p1, p2, p4 and p2, p3, p4; otherwise the split
        ' runs along p1-p3.
        If DirectionULLR Then
            P1P2P3 = New Coordinate() {p1, p2, p4, p1}
            P3P4P1 = New Coordinate() {p2, p3, p4, p2}
        Else
            P1P2P3 = New Coordinate() {p1, p2, p3, p1}
            P3P4P1 = New Coordinate() {p1, p3, p4, p1}
        End If

        Dim t1 As New Polygon(New LinearRing(P1P2P3))
        Dim t2 As New Polygon(New LinearRing(P3P4P1))

        Dim pt As New Point(x, y)
        ' Intersects includes the boundary, so a point on the shared diagonal is resolved by t1.
        If t1.Intersects(pt) Then
            Return PointZFrom3Points(P1P2P3(0), P1P2P3(1), P1P2P3(2), pt.Coordinate)
        ElseIf t2.Intersects(pt) Then
            Return PointZFrom3Points(P3P4P1(0), P3P4P1(1), P3P4P1(2), pt.Coordinate)
        End If
        ' Reached only when neither triangle contains the point.
        Throw New Exception("No Point Found")
    End Function

#Region "Contour Creation"
    ''' <summary>
    ''' Clips the line to the triangle and gives each vertex of the clipped part the Z of the
    ''' triangle's plane; a touch at a single point, or fewer than two points, returns Nothing.
    ''' </summary>
    Private Function Intersect(p1 As Coordinate, p2 As Coordinate, p3 As Coordinate, Line As ILineString) As Coordinate()
        Dim res As New List(Of Coordinate)
        Dim tri As IPolygon = Line.Factory.CreatePolygon(New Coordinate() {p1, p2, p3, p1})
        If tri.Intersects(Line) Then
            Dim sectedgeom As IGeometry = tri.Intersection(Line)
            If Not sectedgeom.GeometryType = "Point" Then
                For i = 0 To CType(sectedgeom, ILineString).NumPoints - 1
                    res.Add(New CoordinateZ(sectedgeom.Coordinates(i).X, sectedgeom.Coordinates(i).Y, PointZFrom3Points(p1, p2, p3, sectedgeom.Coordinates(i))))
                Next
            End If
        End If

        If res.Count < 2 Then
            Return Nothing
        Else
            Return res.ToArray
        End If
    End Function

    ''' <summary>
    ''' The plane's normal is V3 = (P2-P1) × (P3-P1), and n·(Q-P1) = 0 is solved for z. Example: P1
    ''' (0,0,0), P2 (1,0,2), P3 (0,1,4) give V3 (-2,-4,1), so the point (0.5, 0.5) gets 3. Points
    ''' that are collinear in XY make V3.Z zero, and the division then yields infinity or NaN.
    ''' </summary>
    Private Function PointZFrom3Points(P1 As Coordinate, P2 As Coordinate, P3 As Coordinate, Point As Coordinate) As Double
        Dim V1 As New CoordinateZ
        Dim V2 As New CoordinateZ
        Dim V3 As Coordinate

        V1.X = P2.X - P1.X
        V1.Y = P2.Y - P1.Y
        V1.Z = P2.Z - P1.Z

        V2.X = P3.X - P1.X
        V2.Y = P3.Y - P1.Y
        V2.Z = P3.Z - P1.Z

        V3 = CrossProduct(V1, V2)
        Return ((-V3.X * (Point.X - P1.X) - V3.Y * (Point.Y - P1.Y)) / V3.Z) + P1.Z
    End Function

    ''' <summary>
    ''' Standard 3D cross product, returned as a CoordinateZ.
    ''' </summary>
    Private Function CrossProduct(aPoint As Coordinate, bPoint As Coordinate) As Coordinate
        Dim result As New CoordinateZ
        result.X = aPoint.Y * bPoint.Z - aPoint.Z * bPoint.Y
        result.Y = aPoint.Z * bPoint.X - aPoint.X * bPoint.Z
        result.Z = aPoint.X * bPoint.Y - aPoint.Y * bPoint.X
        Return result
    End Function

#End Region

End Class
