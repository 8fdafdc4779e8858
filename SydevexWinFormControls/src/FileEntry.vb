Imports System.Windows.Forms


Partial Public Class FileEntry


    ''' <summary>
    ''' Checks if point is valid to use
    ''' Method just checks if there is a numeric entry for
    ''' X Y and Z component
    ''' Z is checked cause there are projects that doesn't
    ''' need or have this information
    ''' </summary>
    Public Function IsValid() As Boolean

        ' Empty coordinates already read as "0", so only non-numeric text makes X, Y or Z fail
        ' here.
        Dim nameValid As Boolean = Not String.IsNullOrEmpty(Name)
        Dim xValid As Boolean = IsNumeric(X)
        Dim yValid As Boolean = IsNumeric(Y)
        Dim zValid As Boolean = IsNumeric(Z)

        If nameValid = True Then
            If xValid = True Then
                If yValid = True Then
                    If zValid = True Then
                        Return True
                    End If
                End If
            End If
        End If

        Return False

    End Function

    ''' <summary>
    ''' Transforms read values into TopographicPoint instance
    ''' if value is unavaible then set nan or at least 0 as value
    ''' </summary>
    Public Function ToTopographicPoint() As TopographicPoint

        If IsValid() Then
            Return New TopographicPoint(Code, Name, Double.Parse(X, Globalization.CultureInfo.InvariantCulture), Double.Parse(Y, Globalization.CultureInfo.InvariantCulture), Double.Parse(Z, Globalization.CultureInfo.InvariantCulture))
        Else
            ' An invalid row still yields a point, with the message as its name and zero
            ' coordinates, so check IsValid first to filter such rows out.
            Return New TopographicPoint("", "Non numeric values or empty name", 0, 0, 0)
        End If

    End Function


    ''' <summary>
    ''' Maps combo boxes data into list of strings
    ''' List is of five elements because every point has five properites
    ''' </summary>
    Shared Public Function GetComboBoxesSelectedItems(ByVal cmBoxes As ComboBox()) As String()

        ' Five empty entries keep the later index lookups 0 to 4 in range.
        If cmBoxes Is Nothing OrElse cmBoxes.Count = 0 Then
            Return {"", "", "", "", ""}
        End If

        ' Otherwise the result has one entry per box, which may differ from five.
        Dim selections(cmBoxes.Count - 1) As String

        For i As Integer = 0 To cmBoxes.Count - 1

            selections(i) = If(cmBoxes(i).SelectedItem IsNot Nothing, cmBoxes(i).SelectedItem.ToString(), String.Empty)
        Next

        Return selections

    End Function

    ''' <summary>
    ''' This method is used to parse data from files into collumns shoen at combo boxes
    ''' For every readed point data it returns proper collumn index, if  mapping on column
    ''' can not be done then -1 is assumed
    ''' </summary>
    Shared Public Function GetColumnPlacement(ByVal selection() As String, ByVal grid As DataGridView) As Integer()

        If grid Is Nothing OrElse selection Is Nothing OrElse selection.Length = 0 Then
            Return {-1, -1, -1, -1, -1}
        End If


        ' Entries follow the order name, X, Y, Z, code, and -1 marks an unmapped field. Selection
        ' needs at least five entries. If several headers match, the last matching column wins.
        Dim collumnIndex As Integer() = {-1, -1, -1, -1, -1}

        For i As Integer = 0 To collumnIndex.Length - 1
            For g As Integer = 0 To grid.Columns.Count - 1

                If selection(i) = grid.Columns.Item(g).HeaderText Then
                    collumnIndex(i) = grid.Columns.IndexOf(grid.Columns.Item(g))
                End If

            Next
        Next

        Return collumnIndex

    End Function

    ''' <summary>
    ''' This method transforms array of collumns indexes
    ''' And DataGridView instance into array of strings
    ''' that store point data
    ''' </summary>
    Shared Public Function MapIndexesToGridRowValues(ByVal columnIndexes() As Integer, row As DataGridViewRow,
                                                 ByVal autoNumbering As Boolean, ByVal defaultZ As String, defaultCodeValue As String) As String()

        Dim selection As String() = {"", "", "", "", ""}

        If row Is Nothing OrElse columnIndexes Is Nothing OrElse columnIndexes.Length = 0 Then
            Return selection
        End If

        If autoNumbering = False Then
            If columnIndexes(0) <> -1 Then
                selection(0) = row.Cells.Item(columnIndexes(0)).Value.ToString()
            Else
                selection(0) = String.Empty
            End If
        Else
            ' The name is the 1-based grid position, so row index 0 gives "1".
            selection(0) = (row.Index + 1).ToString
        End If

        If columnIndexes(1) <> -1 Then
            selection(1) = row.Cells.Item(columnIndexes(1)).Value.ToString()
        Else
            selection(1) = String.Empty
        End If

        If columnIndexes(2) <> -1 Then
            selection(2) = row.Cells.Item(columnIndexes(2)).Value.ToString()
        Else
            selection(2) = String.Empty
        End If

        ' A non-empty default overrides the mapped column for every row, and the same applies to
        ' the code.
        If String.IsNullOrEmpty(defaultZ) Then
            If columnIndexes(3) <> -1 Then
                selection(3) = row.Cells.Item(columnIndexes(3)).Value.ToString()
            Else
                selection(3) = String.Empty
            End If
        Else
            selection(3) = defaultZ
        End If

        If String.IsNullOrEmpty(defaultCodeValue) Then
            If columnIndexes(4) <> -1 Then
                selection(4) = row.Cells.Item(columnIndexes(4)).Value.ToString()
            Else
                selection(4) = String.Empty
            End If
        Else
            selection(4) = defaultCodeValue
        End If

        Return selection

    End Function

End Class
