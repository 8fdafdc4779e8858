' Extends the Phi/Lambda system with an id, name, type tag, coefficient arrays A and B, and two
' polygons. The constructor is Friend, so instances are made inside the assembly, as FillaXartou
' does.
Imports GeoAPI.Geometries

Public Class CoordinateSystemNamedHatt
    Inherits CoordinateSystemHatt

    Public Enum Type5000
        H
        B
    End Enum

    Public Property Id As String
    Public Property Name As String
    Public Property Type As Type5000
    Public Property A As Double()
    Public Property B As Double()
    ReadOnly Property Polygon As IPolygon
    ''' <summary>
    ''' Nothing until FillaXartou.NamedHattList fills it with Polygon transformed from
    ''' Predefined.GreekGrid to Predefined.Bessel.
    ''' </summary>
    Friend Property BesselPolygon As IPolygon

    Friend Sub New(name As String, phi As GeographicCoordinate, lambda As GeographicCoordinate, A As Double(), B As Double(), EgsaPolygon As IPolygon)
        MyBase.New(phi, lambda)
        Me.Name = name
        Me.A = A
        Me.B = B
        ' Type starts as H; a caller can override it with a With block, as ToNamedHatt does.
        Type = Type5000.H
        Me._Polygon = EgsaPolygon
    End Sub
End Class
