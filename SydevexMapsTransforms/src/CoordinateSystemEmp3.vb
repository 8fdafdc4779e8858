' Holds a name and a single Lambda coordinate, both set by the constructor, as a
' CoordinateSystemBase subtype.
Imports GeoAPI.CoordinateSystems

Public Class CoordinateSystemEmp3
    Inherits CoordinateSystemBase
    Public Property Name As String
    Public Property Lambda As GeographicCoordinate

    Public Sub New(Name As String, lambda As GeographicCoordinate)
        Me.Name = Name
        Me.Lambda = lambda
    End Sub
End Class
