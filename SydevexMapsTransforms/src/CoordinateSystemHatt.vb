' Carries a Phi and Lambda geographic coordinate pair, set once by the constructor, as a
' CoordinateSystemBase subtype.
Imports GeoAPI.CoordinateSystems

Public Class CoordinateSystemHatt
    Inherits CoordinateSystemBase

    Public Property Phi As GeographicCoordinate
    Public Property Lambda As GeographicCoordinate

    Public Sub New(phi As GeographicCoordinate, lambda As GeographicCoordinate)
        Me.Phi = phi
        Me.Lambda = lambda
    End Sub

End Class
