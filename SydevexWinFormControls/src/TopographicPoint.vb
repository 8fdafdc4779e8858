''' <summary>
''' A surveyed point read from a delimited file: name, coordinates and code.
''' </summary>
Public Class TopographicPoint

    Public Property Code As String
    Public Property Name As String
    Public Property X As Double
    Public Property Y As Double
    Public Property Z As Double

    Public Sub New(code As String, name As String, x As Double, y As Double, z As Double)
        Me.Code = code
        Me.Name = name
        Me.X = x
        Me.Y = y
        Me.Z = z
    End Sub

End Class
