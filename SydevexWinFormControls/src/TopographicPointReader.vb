' Lets the user pick topographic points from a modal reader dialog and wraps each parsed line as a
' FileEntry. FileEntry holds one string array indexed as name, X, Y, Z, code. Its getters fill in
' missing values, for use by the validation and conversion methods.
Imports System.Windows.Forms

Public Class TopographicPointReader


    Public Shared Function GetDialog() As List(Of TopographicPoint)
        Dim readerDialog As New PointReaderDialog()

        ' Any result other than OK returns Nothing, so callers must check for it.
        If readerDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Return readerDialog.ReturnList
        End If

        Return Nothing

    End Function

End Class

Public Class FileEntry

    'properties
    ''' <summary>
    ''' Inner content of the line
    ''' </summary>
    Private _row As String()

    ''' <summary>
    ''' Inner control, all operations
    ''' on row values occures 
    ''' in this list of strings
    ''' </summary>
    Public Property Row As List(Of String)
        Get
            ' ToList builds a new list on every read, so edits to it reach the entry only when
            ' assigned back through the setter.
            Row = _row.ToList
        End Get
        Set(value As List(Of String))
            _row = value.ToArray()
        End Set
    End Property

    Public Property Name As String
        Get
            ' Getters write their default back into _row, so reading a property changes the stored
            ' row.
            If _row(0) Is Nothing Then
                _row(0) = String.Empty
            End If
            Return _row(0)
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property X As String
        Get
            ' Both null and empty become "0", so a missing coordinate still passes IsNumeric and
            ' parses as zero.
            If String.IsNullOrEmpty(_row(1)) Then
                _row(1) = "0"
            End If
            Return _row(1)
        End Get
        Set(value As String)

        End Set
    End Property
    Public Property Y As String
        Get
            If String.IsNullOrEmpty(_row(2)) Then
                _row(2) = "0"
            End If
            Return _row(2)
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property Z As String
        Get
            If String.IsNullOrEmpty(_row(3)) Then
                _row(3) = "0"
            End If
            Return _row(3)
        End Get
        Set(value As String)

        End Set
    End Property

    Public Property Code As String
        Get
            If _row(4) Is Nothing Then
                _row(4) = String.Empty
            End If
            Return _row(4)
        End Get
        Set(value As String)

        End Set
    End Property

    ''' <summary>
    ''' The getters read indexes 0 to 4, so parsedRow needs at least five elements.
    ''' </summary>
    Public Sub New(ByVal parsedRow() As String)
        _row = parsedRow
    End Sub

    ''' <summary>
    ''' Row must be assigned before any other property is read.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
