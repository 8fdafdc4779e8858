Namespace Generic
    ''' <summary>
    ''' A cell of a grid by row (y) and column (x); row 0 is the bottom row, column 0 the left one.
    ''' </summary>
    Public Structure GridAddress
        Public Property Row As Integer
        Public Property Column As Integer

        Public Sub New(row As Integer, column As Integer)
            Me.Row = row
            Me.Column = column
        End Sub
    End Structure
End Namespace
