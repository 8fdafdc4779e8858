' Loads entries from the embedded filla_xartou_json resource and turns each into a
' CoordinateSystemNamedHatt. An entry has a name, id, Phi/Lambda, Alpha/Beta arrays, a type and a
' ring of points. The list is built lazily on the first read of NamedHattList, which also projects
' each polygon from Predefined.GreekGrid to Predefined.Bessel. Lookups by name, by id, or by a
' point in either system search this list. The last match is remembered in a shared field, so
' repeated queries for the same entry skip the search. The instance properties serve as the JSON
' deserialization target.
Imports System.Collections.ObjectModel
Imports GeoAPI.Geometries
Imports GeoAPI.CoordinateSystems
Imports NetTopologySuite.Geometries
Imports ProjNet.CoordinateSystems
Imports NetTopologySuite.CoordinateSystems.Transformations

''' <summary>
''' Φύλλα Χάρτου
''' </summary>
Public Class FillaXartou
    Public Sub New()

    End Sub
    ''' <summary>
    ''' A one-entry cache shared by all four lookup functions; any successful lookup replaces it.
    ''' </summary>
    Private Shared LastUsedFilloXartou As CoordinateSystemNamedHatt
    Public Property Id As String
    Public Property Name As String
    Public Property Phi As Double
    Public Property Lambda As Double
    Public Property Alpha As Double()
    Public Property Beta As Double()
    Public Property Type As CoordinateSystemNamedHatt.Type5000
    ''' <summary>
    ''' Each element is read as x(0), x(1) to build the polygon that becomes the entry's Polygon.
    ''' </summary>
    Public Property Ring As List(Of Double())
    Private Shared _NamedHattList As List(Of CoordinateSystemNamedHatt)
    Public Shared ReadOnly Property NamedHattList As ReadOnlyCollection(Of CoordinateSystemNamedHatt)
        Get
            ' Built once; BesselPolygon is filled here, before any caller can read an entry
            ' through this property.
            If _NamedHattList Is Nothing Then
                _NamedHattList = Deserialize()
                Dim transform = CoordinateTransformationFactory.Create(Predefined.GreekGrid, Predefined.Bessel)
                For Each namedHatt In _NamedHattList
                    ' Transforms a copy of each Polygon with the grid-to-Bessel maths, keeping the
                    ' stored Polygon as the source geometry.
                    namedHatt.BesselPolygon = GeometryTransform.TransformGeometry(GeometryFactory.Default, namedHatt.Polygon.Copy(), transform.MathTransform)
                Next
            End If
            ' The wrapper stops callers from adding or removing entries, but the entries
            ' themselves stay mutable.
            Return _NamedHattList.AsReadOnly
        End Get
    End Property
    Public Shared Function GetNamedHattByName(name As String) As CoordinateSystemNamedHatt
        ' String.Equals on the instance compares ordinally and case-sensitively, so "ab" does not
        ' match "AB".
        If LastUsedFilloXartou IsNot Nothing AndAlso LastUsedFilloXartou.Name.Equals(name) Then
            Return LastUsedFilloXartou
        Else
            Dim l = NamedHattList.FirstOrDefault(Function(x) x.Name.Equals(name))
            ' An unknown name throws and leaves the cache as it was.
            If l Is Nothing Then Throw New Exception("No suitable fillo xartou was found for name")
            LastUsedFilloXartou = l
            Return LastUsedFilloXartou
        End If
    End Function
    Public Shared Function GetNamedHattById(id As String) As CoordinateSystemNamedHatt
        ' The shared String.Equals also compares correctly when the cached Id is Nothing.
        If LastUsedFilloXartou IsNot Nothing AndAlso String.Equals(LastUsedFilloXartou.Id, id) Then
            Return LastUsedFilloXartou
        Else
            Dim l = NamedHattList.FirstOrDefault(Function(x) x.Id.Equals(id))
            If l Is Nothing Then Throw New Exception("No suitable fillo xartou was found for id")
            LastUsedFilloXartou = l
            Return LastUsedFilloXartou
        End If
    End Function
    ''' <summary>
    ''' point(0) and point(1) are x and y in Bessel-projected coordinates; any further values are
    ''' ignored.
    ''' </summary>
    Public Shared Function GetNamedHattFromBessel(point As Double()) As CoordinateSystemNamedHatt
        Dim c As New Coordinate(point(0), point(1))
        Dim f As New Point(c)
        ' The envelope test is a cheap rejection before the exact polygon Contains test.
        If LastUsedFilloXartou IsNot Nothing AndAlso LastUsedFilloXartou.BesselPolygon.EnvelopeInternal.Contains(c) AndAlso LastUsedFilloXartou.BesselPolygon.Contains(f) Then
            Return LastUsedFilloXartou
        Else
            ' Inside points have distance 0 and so win. A point outside every polygon still gets
            ' the nearest entry: 10 m from A and 500 m from B returns A. The result is Nothing
            ' only for an empty list. Every entry's distance is computed.
            LastUsedFilloXartou = NamedHattList.OrderBy(Function(x) x.BesselPolygon.Distance(f)).FirstOrDefault
            Return LastUsedFilloXartou
        End If
    End Function
    Public Shared Function GetNamedHattFromEgsa(point As Double()) As CoordinateSystemNamedHatt
        Dim c As New Coordinate(point(0), point(1))
        Dim f As New Point(c)
        If LastUsedFilloXartou IsNot Nothing AndAlso LastUsedFilloXartou.Polygon.EnvelopeInternal.Contains(c) AndAlso LastUsedFilloXartou.Polygon.Contains(f) Then
            Return LastUsedFilloXartou
        Else
            ' Same nearest-polygon rule as the Bessel lookup, but against Polygon in grid
            ' coordinates.
            LastUsedFilloXartou = NamedHattList.OrderBy(Function(x) x.Polygon.Distance(f)).FirstOrDefault
            Return LastUsedFilloXartou
        End If
    End Function
    Private ReadOnly Property RingCoordinates() As Coordinate()
        Get
            Return Ring.Select(Function(x) New Coordinate(x(0), x(1))).ToArray
        End Get
    End Property
    Private Function ToNamedHatt() As CoordinateSystemNamedHatt
        ' LinearRing requires a closed ring, with the first point repeated as the last, so each
        ' JSON ring must already be closed.
        Dim egsaPolygon = New Polygon(New LinearRing(RingCoordinates))
        ' Phi and Lambda are read in the DDMMSSssssss coordinate format. The With block sets Type
        ' and Id after the constructor has set Type to H.
        Return New CoordinateSystemNamedHatt(Me.Name, New GeographicCoordinate(Me.Phi, GeographicCoordinate.GeographicCoordinateType.DDMMSSssssss), New GeographicCoordinate(Me.Lambda, GeographicCoordinate.GeographicCoordinateType.DDMMSSssssss), Me.Alpha, Me.Beta, egsaPolygon) With {.Type = Me.Type, .Id = Me.Id}
    End Function
    Private Shared Function Deserialize() As List(Of CoordinateSystemNamedHatt)
        ' The list comes from the project's embedded resource string.
        Dim list = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of FillaXartou))(My.Resources.filla_xartou_json)
        Return list.Select(Function(x) x.ToNamedHatt).ToList
    End Function
End Class
