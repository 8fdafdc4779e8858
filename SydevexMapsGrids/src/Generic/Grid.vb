' Stores values of type T on a regular square-cell raster anchored at a lower-left corner, and
' maps world x/y coordinates to row/column cells and back. Storage is a [row, column] array: rows
' count upward in y from yllCorner, columns rightward in x from xllCorner. GetAddress floors a
' coordinate into a cell, and GetCoords returns a cell's centre. Merge and GetSubGrid build new
' grids and fill each cell by sampling this grid at that cell's centre. GridValue pairs a value
' with its centre coordinate and recomputes its row and column through the parent grid.
Imports GeoAPI.Geometries

Namespace Generic
Public Class Grid(Of T)


    '/// <summary>
    '/// Array of data values
    '/// </summary>
    Public Property values() As T(,)
        'centered coordinates
        'columns x ;; rows y

        '[row, cols]
        '[y, x]


    '/// <summary>
    '/// Number of cells in the x direction
    '/// </summary>
    Public Property ncols As Integer
    '/// <summary>
    '/// Number of cells in the y direction
    '/// </summary>
    Public Property nrows As Integer
    '/// <summary>
    '/// X coordinate of the lower left bound of the grid
    '/// </summary>
    Public Property xllCorner As Double


    '/// <summary>
    '/// Y coordinate of the lower left bound of the grid
    '/// </summary>
    Public Property yllCorner As Double


    '/// <summary>
    '/// The size of a grid cell
    '/// </summary>
    Public Property cellSize As Double

    ''' <summary>
    ''' Explicit-size constructor, which allocates a nrows by ncols array filled with T's default.
    ''' </summary>
    Public Sub New(ncols As Integer, nrows As Integer, xllCorner As Double, yllcorner As Double, cellSize As Double)
        Me.ncols = ncols
        Me.nrows = nrows
        Me.xllCorner = xllCorner
        Me.yllCorner = yllcorner
        Me.cellSize = cellSize
        ' VB array bounds are upper indexes, so nrows - 1 and ncols - 1 give exactly nrows by
        ' ncols cells.
        values = New T(nrows - 1, ncols - 1) {}
    End Sub
    Public Sub New(Env As Envelope, cellSize As Double)
        Me.xllCorner = Env.MinX
        Me.yllCorner = Env.MinY
        ' Ceiling rounds the cell count up so the grid covers the whole envelope. For a width of
        ' 25 and a cellSize of 10, this gives 3 columns. The grid's own Envelope then reaches 30,
        ' so it is wider than the input.
        Me.ncols = CInt(Math.Ceiling((Env.Width / cellSize)))
        Me.nrows = CInt(Math.Ceiling((Env.Height / cellSize)))
        Me.cellSize = cellSize
        values = New T(nrows - 1, ncols - 1) {}
    End Sub

    ''' <summary>
    ''' Leaves values unallocated and all sizes zero, so the indexing members cannot be used until
    ''' values and the sizes are assigned.
    ''' </summary>
    Public Sub New()
    End Sub

    Public ReadOnly Property Envelope As Envelope
        Get
            ' Extent is derived from the cell count, not from any stored envelope, so it matches
            ' the ceiling-rounded size.
            Return New Envelope(xllCorner, xllCorner + ncols * cellSize, yllCorner, yllCorner + cellSize * nrows)
        End Get
    End Property

    Public Sub SetValue(x As Double, y As Double, value As T)
        Dim address As GridAddress = GetAddress(x, y)
        Dim col As Integer = address.Column
        Dim row As Integer = address.Row

        ' Writing outside the grid throws, whereas GetValue returns T's default for the same case.
        If (row < 0) Or (col < 0) Or (row > nrows - 1) Or (col > ncols - 1) Then

            Throw New Exception("coordinates out of bounds")
        Else

            values(row, col) = value
        End If
    End Sub

    ''' <summary>
    ''' Collects the values of up to eight surrounding cells. The row and column ranges are clamped
    ''' at the grid edges, so a corner cell yields only three values.
    ''' </summary>
    Public Function GetNeighbors(x As Double, y As Double) As IEnumerable(Of T)
        Dim g As GridAddress = GetAddress(x, y)
        Dim row As Integer = g.Row
        Dim col As Integer = g.Column
        Dim neighbors As New List(Of T)
        Dim minrow As Integer = Math.Max(row - 1, 0)
        Dim maxrow As Integer = Math.Min(row + 1, nrows - 1)
        Dim mincol As Integer = Math.Max(col - 1, 0)
        Dim maxcol As Integer = Math.Min(col + 1, ncols - 1)
        For i As Integer = minrow To maxrow
            For j As Integer = mincol To maxcol
                ' Skips only the centre cell itself, and every other cell in the clamped 3x3 block
                ' is added.
                If i <> row Or j <> col Then
                    neighbors.Add(values(i, j))
                End If
            Next
        Next

        Return neighbors
    End Function
    ''' <summary>
    ''' Unions the two extents and samples both grids at each cell centre of the union. This grid's
    ''' value takes priority, and the other grid fills only where this one has Nothing.
    ''' </summary>
    Public Function Merge(grd As Grid(Of T)) As Grid(Of T)
        ' Unequal cell sizes are rejected because both grids are read through the same union cell
        ' centres.
        If cellSize <> grd.cellSize Then
            Throw New Exception("CellSizes must be identical")
        End If
        Dim unionEnv As Envelope = Me.Envelope
        unionEnv.ExpandToInclude(grd.Envelope)

        Dim retGrd As New Grid(Of T)(unionEnv, cellSize)

        For i As Integer = 0 To retGrd.nrows - 1
            For j As Integer = 0 To retGrd.ncols - 1

                Dim c As Coordinate = retGrd.GetCoords(i, j)
                ' Centres that fall outside this grid come back as Nothing through GetValue's
                ' bounds check, so the other grid is consulted there.
                Dim v As T = Me.GetValue(c.X, c.Y)

                If v Is Nothing Then
                    v = grd.GetValue(c.X, c.Y)
                    If Not (v Is Nothing) Then
                        retGrd.SetValue(c.X, c.Y, v)

                    End If
                Else

                    retGrd.SetValue(c.X, c.Y, v)


                End If
            Next
        Next


        Return retGrd
    End Function

    ''' <summary>
    ''' Returns one GridValue per cell whose value is not Nothing, in row-major order starting from
    ''' the bottom row.
    ''' </summary>
    Public Function ToList() As List(Of GridValue(Of T))
        Dim ret As New List(Of GridValue(Of T)): Dim c As Coordinate

        For i As Integer = 0 To nrows - 1
            For j As Integer = 0 To ncols - 1
                If Not values(i, j) Is Nothing Then
                    c = GetCoords(i, j)

                    Dim gv As New GridValue(Of T)(GetCoords(i, j), values(i, j), Me)

                    ret.Add(gv)



                End If
            Next
        Next
        Return ret
    End Function

    '' <param name="iRow">Row index (y coordinate)</param>
    '' <param name="iCol">Column index (x coordinate)</param>
    Public Function GetCoords(iRow As Integer, iCol As Integer) As Coordinate

        ' Cell centre: the lower-left corner plus index times cellSize plus half a cell. With
        ' xllCorner 0 and cellSize 10, column 2 gives x = 25.
        Return New CoordinateZ((xllCorner + (iCol * cellSize)) + (cellSize / 2D), (yllCorner + (iRow * cellSize)) + (cellSize / 2D))
    End Function
    Public Function GetCoords(address As GridAddress) As Coordinate
        Return GetCoords(address.Row, address.Column)
    End Function

    ''' <summary>
    ''' Offsets the cell centre by half a cell in each axis to reach the requested corner. CENTER
    ''' returns the centre unchanged.
    ''' </summary>
    Public Function GetCoords(address As GridAddress, location As CoordLocationEnum) As Coordinate
        Dim c As Coordinate = GetCoords(address)
        Dim hs As Double = cellSize / 2.0

        Select Case location
            Case CoordLocationEnum.BOTTOM_LEFT
                Return New Coordinate(c.X - hs, c.Y - hs)
            Case CoordLocationEnum.BOTTOM_RIGHT
                Return New Coordinate(c.X + hs, c.Y - hs)
            Case CoordLocationEnum.UPPER_LEFT
                Return New Coordinate(c.X - hs, c.Y + hs)
            Case CoordLocationEnum.UPPER_RIGHT
                Return New Coordinate(c.X + hs, c.Y + hs)
            Case CoordLocationEnum.CENTER
                Return New Coordinate(c.X, c.Y)
            Case Else

                Throw New NotImplementedException("location was not found in enumeration")
        End Select

    End Function

    '/// <summary>
    '/// Gets Grid address of coordinate location
    '/// </summary>
    '/// <param name="x">x coordinate (x)</param>
    '/// <param name="y">y coordinate (y)</param>

    Public Function GetAddress(x As Double, y As Double) As GridAddress

        ' Floor, rather than CInt's rounding, keeps every point inside a cell mapped to that cell.
        ' With cellSize 10, x = 25 gives column 2, and x = -1 gives -1, which callers treat as out
        ' of bounds.
        Dim c As Double = Math.Floor(((x - xllCorner) / cellSize))
        Dim r As Double = Math.Floor(((y - yllCorner) / cellSize))

        Return New GridAddress(CInt(r), CInt(c))
    End Function

    Public Function GetValue(x As Double, y As Double) As T

        Dim address As GridAddress = GetAddress(x, y)
        Dim col As Integer = address.Column
        Dim row As Integer = address.Row

        ' Out-of-range coordinates return T's default instead of throwing, so callers can probe
        ' beyond the grid.
        If (row < 0) Or (col < 0) Or (row > nrows - 1) Or (col > ncols - 1) Then

            Return Nothing
        Else

            Return values(row, col)
        End If
    End Function
    '/// <summary>
    '/// Gets the value of the grid
    '/// </summary>
    '/// <param name="iRow">row, y coordinate</param>
    '/// <param name="jCol">column, x coordinate</param>
    '/// <returns></returns>
    Public Function GetValue(iRow As Integer, jCol As Integer) As T

        ' Same bounds rule as the coordinate overload, but it uses indexes directly without going
        ' through GetAddress.
        If (iRow < 0) Or (jCol < 0) Or (iRow > nrows - 1) Or (jCol > ncols - 1) Then

            Return Nothing
        Else

            Return values(iRow, jCol)
        End If
    End Function
    '/// <summary>
    '/// Creates a sub grid based on the given envelope
    '/// </summary>
    '/// <param name="envelope"></param>
    '/// <returns>A new grid</returns>
    Public Function GetSubGrid(envelope As Envelope) As Grid(Of T)
        ' The new grid takes its origin and ceiling-rounded size from the given envelope and keeps
        ' this grid's cellSize.
        Dim g As New Grid(Of T)(envelope, Me.cellSize)

        For i As Integer = 0 To g.nrows - 1
            For j As Integer = 0 To g.ncols - 1
                Dim c As Coordinate = g.GetCoords(i, j)
                ' Each new cell is read at its centre from this grid. Cells outside this grid keep
                ' T's default.
                g.values(i, j) = GetValue(c.X, c.Y)
            Next
        Next

        Return g
    End Function

End Class
''' <summary>
''' A CoordinateZ that carries a cell value and a reference to the grid it came from.
''' </summary>
Public Class GridValue(Of T)
    Inherits CoordinateZ

    Public Sub New(X As Double, Y As Double, v As T, parent As Grid(Of T))
        MyBase.New(X, Y)

        Me.Value = v
        ParentGrid = parent
    End Sub
    Public Sub New(X As Double, Y As Double, Z As Double, v As T, parent As Grid(Of T))
        MyBase.New(X, Y, Z)
        Value = v
        ParentGrid = parent
    End Sub

    Public Sub New(coord As Coordinate, v As T, parent As Grid(Of T))
        MyBase.New(coord)
        Value = v
        ParentGrid = parent

    End Sub

    Public Property Value As T
    Public Property ParentGrid As Grid(Of T)

    ''' <summary>
    ''' Row and Column are not stored. Each read recomputes them by passing X and Y back through the
    ''' parent's GetAddress, and throws if no parent is set.
    ''' </summary>
    Public ReadOnly Property Row As Integer
        Get
            If ParentGrid Is Nothing Then
                Throw New NullReferenceException("GetRow(): parent grid is null")
            End If
            Return ParentGrid.GetAddress(X, Y).Row

        End Get
    End Property

    Public ReadOnly Property [Column] As Integer
        Get
            If ParentGrid Is Nothing Then
                Throw New NullReferenceException("GetRow(): parent grid is null")
            End If
            Return ParentGrid.GetAddress(X, Y).Column

        End Get


    End Property

End Class

End Namespace
