' Converts coordinate points between Bessel 1841 geographic coordinates, Emp3 transverse Mercator
' coordinates, local Hatt coordinates (plain, or named with their own polynomial coefficients),
' grid-corrected systems and ordinary ProjNet coordinate systems. Transform picks a handler from
' the type of sourceCS, and that handler picks a pair method from the type of destCS. Pair methods
' chain a few primitive steps: Bessel longitude and latitude are the hub between the custom kinds,
' and Predefined.GreekGrid is the hub towards ProjNet systems, reached from named Hatt coordinates
' by a six-term polynomial. ProjNet transformations are built on first use and cached in three
' fields, so each stays tied to the systems it was first built for until Invert clears them.
Option Strict On
Imports GeoAPI.CoordinateSystems.Transformations
Imports ProjNet.CoordinateSystems
Imports GeoAPI.CoordinateSystems

''' <summary>
''' An instance holds one direction of conversion. Invert swaps that direction in place, while
''' Inverse builds a separate instance.
''' </summary>
Public Class MathTransformCustom
    Inherits MathTransformBase

#Region "Used Constants and Conversions"
    'Bessel 1841 Parameters
    Private Const BIG_SEMIAXIS As Double = 6377397.155
    Private Const INV_F As Double = 299.1528128 ' inverse flattening
    Private Const KAPPA0 As Double = 0.9999 ' scale in the central meridian 
    ''' <summary>
    ''' Added to the scaled easting in Bessel_To_Emp3 and subtracted first in Emp3_To_Bessel, so a
    ''' point on the zone's central meridian gets X = 200000.
    ''' </summary>
    Private Const X_OFFSET As Double = 200000.0
    ''' <summary>
    ''' Added only after the northing series has been scaled by KAPPA0, and removed before Fit
    ''' recovers the footpoint latitude; both directions must use the same value.
    ''' </summary>
    Private Const Y_OFFSET As Double = -3762911.963

#End Region

#Region "Ctors"
    ''' <summary>
    ''' Advised to use this ctor as it constructs full paths
    ''' </summary>
    Public Sub New(ByVal source As CoordinateSystemBase, ByVal destination As CoordinateSystemBase)
        ' CoordinateSystemBase ends pass their BaseCS as the base systems. In the overloads below,
        ' a plain ProjNet system serves as its own base.
        MyBase.New(source, source.BaseCS, destination, destination.BaseCS)
    End Sub
    Public Sub New(ByVal source As CoordinateSystemBase, ByVal destination As ProjNet.CoordinateSystems.CoordinateSystem)
        MyBase.New(source, source.BaseCS, destination, destination)
    End Sub
    Public Sub New(ByVal source As ProjNet.CoordinateSystems.CoordinateSystem, ByVal destination As CoordinateSystemBase)
        MyBase.New(source, source, destination, destination.BaseCS)
    End Sub
    Public Sub New(ByVal source As ProjNet.CoordinateSystems.CoordinateSystem, ByVal destination As ProjNet.CoordinateSystems.CoordinateSystem)
        MyBase.New(source, source, destination, destination)
    End Sub
#End Region

#Region "Proj.Net Specifics"
    Private _proj_source_to_greekGrid As ICoordinateTransformation ' sourceCS to CoordinateSystemEgsa 

    ''' <summary>
    ''' Cached Predefined.GreekGrid-to-destination transformation, filled by Proj_From_Greek_Grid
    ''' and cleared by Invert.
    ''' </summary>
    Private _proj_greekGrid_to_dest As ICoordinateTransformation
    ''' <summary>
    ''' Cached direct ProjNet transformation between two plain systems, filled by
    ''' Proj_Source_To_Dest and cleared by Invert.
    ''' </summary>
    Private _proj_source_to_dest As ICoordinateTransformation

    ' ensure this is called first before the next calls
    Private ReadOnly Property Proj_To_Greek_Grid() As ICoordinateTransformation
        Get
            ' Built once and reused. For a grid-corrected source it starts from that source's
            ' BaseCS, which matches callers such as WithGrid_To_Bessel that remove the grid shift
            ' before System_To_Egsa runs. If sourceCS is neither kind, the field stays Nothing and
            ' the caller's MathTransform access throws.
            If _proj_source_to_greekGrid Is Nothing Then
                If TypeOf sourceCS Is CoordinateSystemWithGrid Then
                    _proj_source_to_greekGrid = ProjFactory.CreateFromCoordinateSystems(DirectCast(sourceCS, CoordinateSystemWithGrid).BaseCS, Predefined.GreekGrid)
                ElseIf TypeOf sourceCS Is CoordinateSystem Then
                    _proj_source_to_greekGrid = ProjFactory.CreateFromCoordinateSystems(DirectCast(sourceCS, CoordinateSystem), Predefined.GreekGrid)
                End If
            End If
            Return _proj_source_to_greekGrid
        End Get

    End Property

    ''' <summary>
    ''' The dest argument matters only while the cache is empty; later calls return the first
    ''' transformation whatever they pass. Within one instance every caller must therefore pass the
    ''' same destination, and the callers here pass destCS, or its BaseCS for grid-corrected
    ''' destinations, consistently.
    ''' </summary>
    Private ReadOnly Property Proj_From_Greek_Grid(ByVal dest As CoordinateSystem) As ICoordinateTransformation
        Get
            If _proj_greekGrid_to_dest Is Nothing AndAlso TypeOf dest Is CoordinateSystem Then
                _proj_greekGrid_to_dest = ProjFactory.CreateFromCoordinateSystems(Predefined.GreekGrid, dest)
            End If
            Return _proj_greekGrid_to_dest
        End Get

    End Property

    ''' <summary>
    ''' Same rule as Proj_From_Greek_Grid: source and dest count only on the first call, and Invert
    ''' resets the field so the swapped pair is built next time.
    ''' </summary>
    Private ReadOnly Property Proj_Source_To_Dest(ByVal source As CoordinateSystem, ByVal dest As CoordinateSystem) As ICoordinateTransformation
        Get
            If _proj_source_to_dest Is Nothing AndAlso TypeOf source Is CoordinateSystem AndAlso TypeOf dest Is CoordinateSystem Then
                _proj_source_to_dest = ProjFactory.CreateFromCoordinateSystems(source, dest)
            End If
            Return _proj_source_to_dest
        End Get

    End Property
#End Region

#Region "Class specified transforms"

#Region "From Bessel Transforms"
    ''' <summary>
    ''' Bessel to Bessel needs no computation, so the same array instance is handed back.
    ''' </summary>
    Private Function Bessel_To_Bessel(point As Double()) As Double()

        'Transform from and to Bessel coordinates (lat, lon)
        Return point
    End Function

    ''' <summary>
    ''' Forward transverse Mercator on the Bessel ellipsoid. Longitude is taken relative to
    ''' Predefined.Bessel.Lambda0 and then to the destination meridian dest.Lambda, and the series
    ''' runs in t0, the longitude difference times cos(latitude). Example: if the longitude minus
    ''' Lambda0 equals dest.Lambda, then t0 = 0, so X = X_OFFSET = 200000 and Y = ellipsoid_arc(lat)
    ''' * 0.9999 + Y_OFFSET.
    ''' </summary>
    Private Function Bessel_To_Emp3(point As Double(), dest As CoordinateSystemEmp3) As Double()
        Dim X As Double
        Dim Y As Double
        Dim Lon As Double
        Dim Lat As Double, LongLocal As Double


        Dim E_2 As Double
        ' A two-value input is padded with a zero height. Only index 0 (longitude) and index 1
        ' (latitude) are read afterwards, so the height never reaches the output.
        If point.Length = 2 Then
            point = {point(0), point(1), 0}
        End If
        ' The GeographicCoordinate difference removes Bessel's reference longitude; its Value then
        ' goes into Math.Cos and Math.Tan, which work in radians.
        Lon = (New GeographicCoordinate(point(0), GeographicCoordinate.GeographicCoordinateType.DDdddddddddd) - Predefined.Bessel.Lambda0).Value

        Lat = New GeographicCoordinate(point(1), GeographicCoordinate.GeographicCoordinateType.DDdddddddddd).Value

        E_2 = Get_E_2() ' Get eccentricity
        ' Longitude from the destination zone's central meridian; its sign sets the sign of X.
        LongLocal = Lon - dest.Lambda.Value
        'Now transverse Mercator
        Dim eta2 As Double
        Dim tan_Lat As Double

        tan_Lat = Math.Tan(Lat)
        ' eta2 is e'^2 cos^2(lat), written as e^2 cos^2 / (1 - e^2), which equals Get_ET_2() *
        ' cos^2 because e'^2 = e^2 / (1 - e^2).
        eta2 = (E_2 * Math.Cos(Lat) * Math.Cos(Lat)) / (1.0# - E_2)

        'The following are intermediate values

        Dim t0 As Double, n0 As Double
        t0 = LongLocal * Math.Cos(Lat)
        n0 = ellipsoid_main_normal_section_radius(Lat)
        Dim arc As Double
        arc = ellipsoid_arc(Lat)

        ' Horner form of t0 * (1 + t0^2 (1 - T + eta2) / 6 + t0^4 (5 - 18T + T^2 + 14 eta2 - 58 T
        ' eta2) / 120), with T = tan^2(lat). It is multiplied by N and KAPPA0 before X_OFFSET is
        ' added.
        X = ((((5.0# - 18.0# * tan_Lat * tan_Lat + (tan_Lat * tan_Lat * tan_Lat * tan_Lat) + 14.0# * eta2) - 58.0# * tan_Lat * tan_Lat * eta2) * t0 * t0 / 120 + (1.0# - tan_Lat * tan_Lat + eta2) / 6.0#) * t0 * t0 + 1.0#) * t0 * KAPPA0 * n0 + X_OFFSET
        ' Northing series: the meridian arc plus even powers of t0 up to the sixth, each
        ' correction carrying N tan(lat).
        Y = (arc + n0 * tan_Lat / 2.0# * t0 * t0 +
                     n0 * tan_Lat / 24.0# * (5.0# - (tan_Lat * tan_Lat) + 9.0# * eta2 + 4.0# * eta2 * eta2) * t0 * t0 * t0 * t0 +
                     n0 * tan_Lat / 720.0# * (61.0# - 58.0# * tan_Lat * tan_Lat) * t0 * t0 * t0 * t0 * t0 * t0)

        ' Scale and offset act on the whole sum, in the reverse of Emp3_To_Bessel's order, which
        ' subtracts Y_OFFSET before Fit divides by KAPPA0.
        Y = Y * KAPPA0 + Y_OFFSET
        Dim s_pons As Double
        s_pons = tan_Lat * t0 * t0 * t0 * (1.0# + 3.0# * eta2 + 4 * eta2 * eta2) / 3.0#

        Dim m_pons As Double
        m_pons = tan_Lat * (2.0# - tan_Lat * tan_Lat) * t0 * t0 * t0 * t0 * t0 / 15.0#

        ' Only easting and northing are returned; the padded height is dropped.
        Return {X, Y}
    End Function

    ''' <summary>
    ''' Local series from a Bessel point into a Hatt system centred on (dest.Phi, dest.Lambda). ro
    ''' is the latitude difference and LongLocal the longitude difference, and N and the meridian
    ''' radius M are taken once at the origin latitude. Example: the origin itself gives ro = 0 and
    ''' LongLocal = 0, so X (a multiple of LongLocal) and Y are both 0.
    ''' </summary>
    Private Function Bessel_To_Hatt(point As Double(), dest As CoordinateSystemHatt) As Double()
        Dim X As Double
        Dim Y As Double
        Dim Lon As Double, LongLocal As Double
        Dim Lat As Double, LatLocal As Double

        Dim ro As Double
        Dim eta2 As Double, tan_Lat As Double, cos_Lat As Double, sin_Lat As Double
        Dim n0 As Double, rho0 As Double

        If point.Length = 2 Then
            point = {point(0), point(1), 0}
        End If
        Lon = (New GeographicCoordinate(point(0), GeographicCoordinate.GeographicCoordinateType.DDdddddddddd) - Predefined.Bessel.Lambda0).Value
        Lat = New GeographicCoordinate(point(1), GeographicCoordinate.GeographicCoordinateType.DDdddddddddd).Value

        ' dest.Lambda is compared with a longitude already reduced by Predefined.Bessel.Lambda0,
        ' so Hatt origins are used relative to Lambda0; Hatt_To_Bessel adds Lambda0 back.
        LatLocal = dest.Phi.Value
        LongLocal = dest.Lambda.Value

        eta2 = Get_ET_2() ' Get Second eccentricity
        ro = Lat - LatLocal
        LongLocal = Lon - LongLocal

        ' All trigonometry uses the origin latitude LatLocal, not the point's latitude.
        cos_Lat = Math.Cos(LatLocal)
        sin_Lat = Math.Sin(LatLocal)
        tan_Lat = Math.Tan(LatLocal)

        n0 = ellipsoid_main_normal_section_radius(LatLocal)
        rho0 = ellipsoid_meridian_radius(LatLocal)

        'In this form, the argument must be measured in radians.
        'this variant is appropriate only for short distances.

        X = (n0 * cos_Lat - rho0 * sin_Lat * ro)
        ' The bracket first holds N cos - M sin ro, then loses the second-order terms in ro^2 and
        ' LongLocal^2. The final multiplication by LongLocal turns it into the easting, so X
        ' changes sign with the longitude difference.
        X = X - (1.0# / 6.0#) * rho0 * cos_Lat * (2.0# + 9.0# * eta2 * sin_Lat * sin_Lat) * ro * ro
        X = X - (1.0# / 6.0#) * n0 * cos_Lat * sin_Lat * sin_Lat * LongLocal * LongLocal
        X = X * LongLocal

        ' Y is the meridian distance M*ro plus corrections. For a point due north of the origin
        ' (LongLocal = 0) it reduces to M*ro + (3/2) M^2 eta2 sin cos ro^2 / N.
        Y = rho0 * ro + 0.5 * n0 * cos_Lat * sin_Lat * LongLocal * LongLocal
        Y = Y + (3.0# / 2.0#) * rho0 * rho0 * eta2 * sin_Lat * cos_Lat * ro * ro / n0
        Y = Y + (1.0# / 6.0#) * rho0 * (1.0# - 4.0# * sin_Lat * sin_Lat + eta2 * (cos_Lat) ^ 4.0#) * ro * LongLocal * LongLocal

        Dim g_bar As Double
        g_bar = tan_Lat * (X / n0) + ((1.0# / 3.0#) * (2.0# + 3.0# * tan_Lat * tan_Lat + 2.0# * eta2 * cos_Lat * cos_Lat) * (X / n0) * (Y / n0))

        Dim c_unb As Double
        c_unb = 1.0# / (3.0# * cos_Lat * cos_Lat * cos_Lat)

        Dim ecs As Double, seta As Double
        ecs = X / n0
        seta = (Y / n0) ^ 2
        Dim psi2 As Double
        psi2 = (X / n0) ^ 2

        ' Easting and northing from the origin, in the units of BIG_SEMIAXIS.
        Return {X, Y}
    End Function

    ''' <summary>
    ''' Grid destinations go through the GreekGrid hub. FillaXartou returns the named Hatt system
    ''' for the Bessel point; the local series and that system's polynomial give
    ''' Predefined.GreekGrid coordinates; ProjNet moves them into dest.BaseCS; and ApplyGrid adds
    ''' the shift.
    ''' </summary>
    Private Function Bessel_To_WithGrid(point As Double(), dest As CoordinateSystemWithGrid) As Double()
        Dim baseNamedHatt As CoordinateSystemNamedHatt = FillaXartou.GetNamedHattFromBessel(point)
        ' The point must first be expressed in the chosen named system's own local coordinates,
        ' because its A and B coefficients expect them.
        point = Bessel_To_Hatt(point, baseNamedHatt)
        point = NamedHatt_To_Egsa(baseNamedHatt, point)
        point = Egsa_To_System(point, dest.BaseCS)
        point = ApplyGrid(point, dest)
        Return point
    End Function

    ''' <summary>
    ''' Same chain as Bessel_To_WithGrid, without the final grid shift.
    ''' </summary>
    Private Function Bessel_To_System(point As Double(), dest As CoordinateSystem) As Double()
        Dim baseNamedHatt As CoordinateSystemNamedHatt = FillaXartou.GetNamedHattFromBessel(point)
        point = Bessel_To_Hatt(point, baseNamedHatt)
        point = NamedHatt_To_Egsa(baseNamedHatt, point)
        point = Egsa_To_System(point, dest)
        Return point
    End Function

#End Region

#Region "From EMP3 Transforms"
    ''' <summary>
    ''' Passing through Bessel lets the source and destination use different central meridians.
    ''' Emp3_To_Bessel reads the source meridian from sourceCS, and Bessel_To_Emp3 reads the
    ''' destination meridian from dest.
    ''' </summary>
    Private Function Emp3_To_Emp3(point As Double(), dest As CoordinateSystemEmp3) As Double()
        point = Emp3_To_Bessel(point)
        point = Bessel_To_Emp3(point, dest)
        Return point
    End Function

    ''' <summary>
    ''' Inverse transverse Mercator. Offsets come off, Fit finds the footpoint latitude whose scaled
    ''' meridian arc equals the northing, and series in D correct the latitude and give the
    ''' longitude from the source meridian. sourceCS must be a CoordinateSystemEmp3, or the
    ''' DirectCast throws. Example: X = X_OFFSET gives D = 0, so the result is the footpoint
    ''' latitude on the source meridian plus Lambda0.
    ''' </summary>
    Private Function Emp3_To_Bessel(point As Double()) As Double()
        'Documented in pages (O 12-14)
        'Transverse_Mercator_Ellipsoid_to_Geographic

        Dim X, Y As Double
        Dim latFinal As Double, longFinal As Double

        Dim latLocal As Double
        Dim x1, D, Eta2, n0, t0 As Double

        If point.Length = 2 Then
            point = {point(0), point(1), 0}
        End If

        Dim bessel = Predefined.Bessel

        'Get the x and y from base cs
        Dim source_Emp3 As CoordinateSystemEmp3 = DirectCast(Me.sourceCS, CoordinateSystemEmp3)



        X = point(0)
        Y = point(1)

        ' Offsets are removed before any scaling, undoing Bessel_To_Emp3, which adds them last.
        X -= X_OFFSET
        Y -= Y_OFFSET

        ' Fit solves for the latitude whose arc equals Y / KAPPA0. N, tan and eta2 below are
        ' evaluated at that footpoint, not at the final latitude.
        latLocal = Fit(Y)

        'Set n0 and t0 for the output Lat, Lon
        n0 = ellipsoid_main_normal_section_radius(latLocal)
        t0 = Math.Tan(latLocal)
        Eta2 = Get_ET_2() * Math.Cos(latLocal) * Math.Cos(latLocal)

        ' D is the easting over the scaled radius N at the footpoint and plays the role of t0 in
        ' the forward series; x1 is D^2.
        D = X / (KAPPA0 * n0)
        x1 = D * D
        ' Even powers of D adjust the footpoint latitude. The leading term -(1 + eta2) t0 D^2 / 2
        ' is zero for D = 0 and lowers a northern latitude as |D| grows.
        latFinal = ((-(61.0# + 90.0# * t0 * t0 + 45.0# * t0 * t0 * t0 * t0) * x1 / 720.0# +
                       (5.0# + 3.0# * t0 * t0 + 6.0# * Eta2 - 3.0# * Eta2 * Eta2 - 6.0# * t0 * t0 * Eta2 - 9.0# * t0 * t0 * Eta2 * Eta2) / 24.0#) * x1 -
                       (1.0# + Eta2) / 2.0#) * x1 * t0 + latLocal

        ' Odd powers of D, divided by cos(footpoint), give the longitude difference; the source
        ' meridian is added here and Lambda0 at the return.
        longFinal = (((5.0# + 6.0# * Eta2 + 28.0# * t0 * t0 + 8.0# * t0 * t0 * Eta2 + 24.0# * t0 * t0 * t0 * t0) * x1 / 120.0# -
                       (1.0# + 2.0# * t0 * t0 + Eta2) / 6.0#) * x1 + 1.0#) * D / Math.Cos(latLocal) + source_Emp3.Lambda.Value

        'Documentation
        'Convergence (O 18)
        Dim nConv As Double
        nConv = X * t0 / (KAPPA0 * n0)


        'Second term (O 33)
        Dim pons2 As Double

        pons2 = (t0 * (1.0# + t0 * t0 - Eta2 - 2.0# * Eta2 * Eta2) * X * X * X / (2.999100089997 * n0 * n0 * n0))


        Dim pons As Double
        pons = t0 * (2.0# + 5.0# * t0 * t0 + 3.0# * t0 * t0 * t0 * t0) * ((X / (KAPPA0 * n0)) ^ 5.0#) / 15

        ' Longitude comes first and latitude second, matching the input order of the Bessel steps,
        ' both converted to the DDdddddddddd format.
        Return {(New GeographicCoordinate(longFinal) + Predefined.Bessel.Lambda0).GetValue(GeographicCoordinate.GeographicCoordinateType.DDdddddddddd), _
                        New GeographicCoordinate(latFinal).GetValue(GeographicCoordinate.GeographicCoordinateType.DDdddddddddd)}

    End Function

    ''' <summary>
    ''' Inverse projection followed by the local Hatt series; sourceCS must be an Emp3 system.
    ''' </summary>
    Private Function Emp3_To_Hatt(point As Double(), dest As CoordinateSystemHatt) As Double()
        point = Emp3_To_Bessel(point)
        point = Bessel_To_Hatt(point, dest)
        Return point
    End Function

    Private Function Emp3_To_WithGrid(point As Double(), dest As CoordinateSystemWithGrid) As Double()
        ' The named Hatt system is chosen from the point's Bessel position, and Emp3_To_Hatt then
        ' recomputes that position on its way into the chosen system.
        Dim baseNamedHatt As CoordinateSystemNamedHatt = FillaXartou.GetNamedHattFromBessel(Emp3_To_Bessel(point))
        point = Emp3_To_Hatt(point, baseNamedHatt)
        point = NamedHatt_To_Egsa(baseNamedHatt, point)
        point = Egsa_To_System(point, dest.BaseCS)
        point = ApplyGrid(point, dest)
        Return point
    End Function

    ''' <summary>
    ''' Like Emp3_To_WithGrid without the grid step; the Bessel position is computed once and used
    ''' both for the lookup and for the series.
    ''' </summary>
    Private Function Emp3_To_System(point As Double(), dest As CoordinateSystem) As Double()
        point = Emp3_To_Bessel(point)
        Dim baseNamedHatt As CoordinateSystemNamedHatt = FillaXartou.GetNamedHattFromBessel(point)
        point = Bessel_To_Hatt(point, baseNamedHatt)
        point = NamedHatt_To_Egsa(baseNamedHatt, point)
        point = Egsa_To_System(point, dest)
        Return point
    End Function

#End Region

#Region "From Hatt Transforms"
    ''' <summary>
    ''' Inverse of Bessel_To_Hatt around (source.Phi, source.Lambda), using N and M at the origin
    ''' latitude and terms up to third order. The system comes in as an argument, so
    ''' System_To_Bessel and System_To_Emp3 can pass a looked-up named system that is not sourceCS.
    ''' Example: X = Y = 0 returns the origin, with Lambda0 added to its longitude.
    ''' </summary>
    Private Function Hatt_To_Bessel(source As CoordinateSystemHatt, point As Double()) As Double()
        Dim X As Double
        Dim Y As Double
        Dim Lon As Double
        Dim Lat As Double

        Dim latFinal As Double, longFinal As Double
        Dim eta2 As Double
        Dim tan_Lat As Double, cos_Lat As Double, sin_Lat As Double
        Dim n0 As Double, rho0 As Double

        If point.Length = 2 Then
            point = {point(0), point(1), 0}
        End If
        X = point(0)
        Y = point(1)

        Lat = source.Phi.Value
        Lon = source.Lambda.Value

        eta2 = Get_ET_2()
        tan_Lat = Math.Tan(Lat)
        cos_Lat = Math.Cos(Lat)
        sin_Lat = Math.Sin(Lat)
        n0 = ellipsoid_main_normal_section_radius(Lat)
        rho0 = ellipsoid_meridian_radius(Lat)

        'Here is the new formulation at the second order (greater precision)
        latFinal = Lat + Y / rho0 - (1.0# / 2.0#) * tan_Lat * (X / rho0) * (X / n0)
        ' Second-order latitude terms; the first-order result is the origin latitude plus Y/M
        ' minus the X^2 term.
        latFinal = latFinal - (3.0# / 2.0#) * eta2 * tan_Lat * cos_Lat * cos_Lat * (Y / rho0) * (Y / n0)
        latFinal = latFinal - (1.0# / 6.0#) * (1.0# + 3.0# * tan_Lat * tan_Lat + eta2 * cos_Lat * cos_Lat - 9.0# * eta2 * sin_Lat * sin_Lat) * (Y / rho0) * (X / n0) ^ 2

        ' The leading term turns the easting into a longitude difference through the parallel
        ' radius N cos(lat0); the others correct for northing and for X^3.
        longFinal = Lon + X / (n0 * Math.Cos(Lat)) + tan_Lat / cos_Lat * (X / n0) * (Y / n0)
        longFinal = longFinal + ((1.0# + 3.0# * tan_Lat * tan_Lat + eta2 * cos_Lat * cos_Lat) / (3.0# * cos_Lat)) * (X / n0) * (Y / n0) ^ 2
        longFinal = longFinal - (tan_Lat * tan_Lat) / (3.0# * cos_Lat) * (X / n0) ^ 3

        Dim Gsi As Double, c_unb As Double
        Gsi = tan_Lat * (X / n0) + (1.0# / 3.0#) * (2.0# + 3.0# * tan_Lat * tan_Lat + 2.0# * eta2 * cos_Lat * cos_Lat) * (X / n0) * (Y / n0)
        c_unb = 1.0# / (3.0# * cos_Lat * cos_Lat * cos_Lat)

        Dim ecs As Double, seta As Double, psi2 As Double
        ecs = X / n0
        seta = (Y / n0) ^ 2
        psi2 = (X / n0) ^ 2

        ' Lambda0 is added back because Bessel_To_Hatt removed it before comparing with the origin
        ' longitude.
        Return {(New GeographicCoordinate(longFinal) + Predefined.Bessel.Lambda0).GetValue(GeographicCoordinate.GeographicCoordinateType.DDdddddddddd), _
                        New GeographicCoordinate(latFinal).GetValue(GeographicCoordinate.GeographicCoordinateType.DDdddddddddd)}
    End Function

    Private Function Hatt_To_Emp3(point As Double(), dest As CoordinateSystemEmp3) As Double()
        Dim source_Hatt As CoordinateSystemHatt = DirectCast(Me.sourceCS, CoordinateSystemHatt)
        point = Hatt_To_Bessel(source_Hatt, point)
        point = Bessel_To_Emp3(point, dest)
        Return point
    End Function

    ''' <summary>
    ''' Each local series is centred on its own origin, so moving between two Hatt systems passes
    ''' through Bessel coordinates.
    ''' </summary>
    Private Function Hatt_To_Hatt(point As Double(), dest As CoordinateSystemHatt) As Double()
        Dim source_Hatt As CoordinateSystemHatt = DirectCast(Me.sourceCS, CoordinateSystemHatt)
        point = Hatt_To_Bessel(source_Hatt, point)
        point = Bessel_To_Hatt(point, dest)
        Return point
    End Function

    Private Function Hatt_To_WithGrid(point As Double(), dest As CoordinateSystemWithGrid) As Double()
        Dim source_Hatt As CoordinateSystemHatt = DirectCast(Me.sourceCS, CoordinateSystemHatt)
        point = Hatt_To_Bessel(source_Hatt, point)
        ' The named Hatt system for the polynomial step is chosen from the point's Bessel
        ' position, not from sourceCS.
        point = Bessel_To_WithGrid(point, dest)
        Return point
    End Function

    Private Function Hatt_To_System(point As Double(), dest As CoordinateSystem) As Double()
        Dim source_Hatt As CoordinateSystemHatt = DirectCast(Me.sourceCS, CoordinateSystemHatt)
        point = Hatt_To_Bessel(source_Hatt, point)
        point = Bessel_To_System(point, dest)
        Return point
    End Function

#End Region

#Region "From NamedHatt Transforms"
    ''' <summary>
    ''' A named source reaches Predefined.GreekGrid with its own coefficients, with no lookup; the
    ''' grid shift comes last, in dest.BaseCS.
    ''' </summary>
    Private Function NamedHatt_To_WithGrid(point As Double(), dest As CoordinateSystemWithGrid) As Double()
        point = NamedHatt_To_System(point, dest.BaseCS)
        point = ApplyGrid(point, dest)
        Return point
    End Function

    Private Function NamedHatt_To_System(point As Double(), dest As CoordinateSystem) As Double()
        ' sourceCS must be a named Hatt system, because its A and B coefficients drive the
        ' polynomial step.
        Dim source_NamedHatt As CoordinateSystemNamedHatt = DirectCast(Me.sourceCS, CoordinateSystemNamedHatt)
        point = NamedHatt_To_Egsa(source_NamedHatt, point)
        point = Egsa_To_System(point, dest)
        Return point
    End Function

    ''' <summary>
    ''' Evaluates two full second-degree polynomials in local x and y, with terms in the order
    ''' constant, x, y, x^2, y^2, xy; A gives the first output and B the second. Example: A = {0, 1,
    ''' 0, 0, 0, 0} and B = {0, 0, 1, 0, 0, 0} return the point unchanged. Egsa_To_NamedHatt inverts
    ''' this by iteration and relies on the same term order.
    ''' </summary>
    Private Function NamedHatt_To_Egsa(source As CoordinateSystemNamedHatt, point As Double()) As Double()
        ' Documentation
        ' From NAMED HATT to EGSA 87 
        ' After the computation (O 33 - O 44), from Named Hatt to EGSA87
        'A[] and B[] are the Coefficient Parameter Array from sourceCS to EGSA
        'See also Remark 4, which warns us not to use a unique set of parameters A[] B[] for NAMED HATT ellipsoids
        Dim eg1 As Double, eg2 As Double
        eg1 = source.A(0) + source.A(1) * point(0) + source.A(2) * point(1) + _
            source.A(3) * point(0) * point(0) + source.A(4) * point(1) * point(1) + _
            source.A(5) * point(0) * point(1)

        eg2 = source.B(0) + source.B(1) * point(0) + source.B(2) * point(1) + _
            source.B(3) * point(0) * point(0) + source.B(4) * point(1) * point(1) + _
            source.B(5) * point(0) * point(1)

        ' Any height in the input is dropped.
        Return {eg1, eg2}
    End Function
#End Region

#Region "From WithGrid Transforms"

    Private Function WithGrid_To_Bessel(point As Double(), dest As CoordinateSystemBessel) As Double()
        ' RemoveGrid yields coordinates in the source's BaseCS, which is also where
        ' Proj_To_Greek_Grid starts for a grid-corrected source, so System_To_Bessel continues
        ' without change.
        point = RemoveGrid(point, DirectCast(sourceCS, CoordinateSystemWithGrid))

        point = System_To_Bessel(point, dest)
        Return point
    End Function

    Private Function WithGrid_To_Emp3(point As Double(), dest As CoordinateSystemEmp3) As Double()
        point = RemoveGrid(point, DirectCast(sourceCS, CoordinateSystemWithGrid))
        point = System_To_Emp3(point, dest)
        Return point
    End Function

    Private Function WithGrid_To_Hatt(point As Double(), dest As CoordinateSystemHatt) As Double()
        point = RemoveGrid(point, DirectCast(sourceCS, CoordinateSystemWithGrid))
        point = System_To_Hatt(point, dest)
        Return point
    End Function

    ''' <summary>
    ''' The ProjNet step runs between the two base systems: the source shift is removed in
    ''' source_WithGrid.BaseCS and the destination shift added in dest.BaseCS.
    ''' </summary>
    Private Function WithGrid_To_WithGrid(point As Double(), dest As CoordinateSystemWithGrid) As Double()
        Dim source_WithGrid As CoordinateSystemWithGrid = DirectCast(Me.sourceCS, CoordinateSystemWithGrid)

        point = RemoveGrid(point, source_WithGrid)
        point = System_To_System(point, source_WithGrid.BaseCS, dest.BaseCS)
        point = ApplyGrid(point, dest)
        Return point
    End Function

    Private Function WithGrid_To_System(point As Double(), dest As CoordinateSystem) As Double()
        Dim source_WithGrid As CoordinateSystemWithGrid = DirectCast(Me.sourceCS, CoordinateSystemWithGrid)
        point = RemoveGrid(point, source_WithGrid)
        point = System_To_System(point, source_WithGrid.BaseCS, dest)
        Return point
    End Function

#End Region

#Region "From System Transforms"
    ''' <summary>
    ''' Direct ProjNet transformation for the pair, built on first use and then reused by
    ''' Proj_Source_To_Dest.
    ''' </summary>
    Private Function System_To_System(point As Double(), source As CoordinateSystem, dest As CoordinateSystem) As Double()
        point = Proj_Source_To_Dest(source, dest).MathTransform.Transform(point)
        Return point
    End Function

    ''' <summary>
    ''' Reverse of ApplyGrid: the Dx and Dy shifts are looked up and subtracted from the point
    ''' instead of added. The result always has three values with a zero height.
    ''' </summary>
    Private Function RemoveGrid(point As Double(), system As CoordinateSystemWithGrid) As Double()
        If point.Length = 2 Then
            point = {point(0), point(1), 0}
        End If
        Dim gridSys As Double()
        ' The lookup position is the point expressed in gridCS, while the shift is applied to the
        ' point as given.
        gridSys = CoordinateTransformationFactory.Create(system.BaseCS, system.gridCS).MathTransform.Transform(point)

        Dim valGridX As Double, valGridY As Double, valGridZ As Double
        ' Values come from bicubic interpolation and are divided by 100. A lookup with no value
        ' becomes 0 through GetValueOrDefault, leaving that axis unshifted. Example: a Dx value of
        ' 25 moves the easting by 0.25.
        valGridX = system.DxGrid.GetValue(gridSys(0), gridSys(1), Grids.InterpolationMethod.Bicubic).GetValueOrDefault() / 100.0
        valGridY = system.DyGrid.GetValue(gridSys(0), gridSys(1), Grids.InterpolationMethod.Bicubic).GetValueOrDefault() / 100.0

        If system.GeoidGrid IsNot Nothing Then
            valGridZ = system.GeoidGrid.GetValue(gridSys(0), gridSys(1), Grids.InterpolationMethod.Bicubic).GetValueOrDefault
        End If

        ' The height is set to 0 rather than carried over.
        point = {point(0) - valGridX, point(1) - valGridY, 0.0}
        Return point
    End Function

    ''' <summary>
    ''' Into Predefined.GreekGrid, pick the named Hatt system from that position, invert its
    ''' polynomial, then apply the local inverse series to reach Bessel coordinates.
    ''' </summary>
    Private Function System_To_Bessel(point As Double(), dest As CoordinateSystemBessel) As Double()
        point = System_To_Egsa(point)
        Dim baseNamedHatt As CoordinateSystemNamedHatt = FillaXartou.GetNamedHattFromEgsa(point)
        point = Egsa_To_NamedHatt(point, baseNamedHatt)
        point = Hatt_To_Bessel(baseNamedHatt, point)
        Return point
    End Function

    ''' <summary>
    ''' System_To_Bessel followed by the forward projection into dest.
    ''' </summary>
    Private Function System_To_Emp3(point As Double(), dest As CoordinateSystemEmp3) As Double()
        point = System_To_Egsa(point)
        Dim baseNamedHatt = FillaXartou.GetNamedHattFromEgsa(point)
        point = Egsa_To_NamedHatt(point, baseNamedHatt)
        point = Hatt_To_Bessel(baseNamedHatt, point)
        point = Bessel_To_Emp3(point, dest)
        Return point
    End Function

    ''' <summary>
    ''' A named destination supplies its own coefficients; otherwise the named system is looked up
    ''' from the GreekGrid position. The point then goes through Bessel coordinates into dest.
    ''' System_To_Egsa can run twice for one point, and the second run reuses the cached
    ''' transformation.
    ''' </summary>
    Private Function System_To_Hatt(point As Double(), dest As CoordinateSystemHatt) As Double()
        Dim baseNamedHatt As CoordinateSystemNamedHatt
        If TypeOf dest Is CoordinateSystemNamedHatt Then
            baseNamedHatt = CType(dest, CoordinateSystemNamedHatt)
        Else
            baseNamedHatt = FillaXartou.GetNamedHattFromEgsa(System_To_Egsa(point))
        End If

        Dim outputPoint() As Double = System_To_Egsa(point)
        outputPoint = Egsa_To_NamedHatt(outputPoint, baseNamedHatt)
        outputPoint = Hatt_To_Bessel(baseNamedHatt, outputPoint)
        outputPoint = Bessel_To_Hatt(outputPoint, dest)
        Return outputPoint
    End Function

    ''' <summary>
    ''' sourceCS must be a plain ProjNet CoordinateSystem here; the grid shift is added after the
    ''' ProjNet step into dest.BaseCS.
    ''' </summary>
    Private Function System_To_WithGrid(point As Double(), dest As CoordinateSystemWithGrid) As Double()
        Dim s = DirectCast(Me.sourceCS, ProjNet.CoordinateSystems.CoordinateSystem)
        point = System_To_System(point, s, dest.BaseCS)
        point = ApplyGrid(point, dest)
        Return point
    End Function

    ''' <summary>
    ''' Uses the transformation cached by Proj_To_Greek_Grid, which starts from sourceCS, or from
    ''' its BaseCS for a grid-corrected source.
    ''' </summary>
    Private Function System_To_Egsa(point As Double()) As Double()
        point = Proj_To_Greek_Grid.MathTransform.Transform(point)
        Return point
    End Function

    ''' <summary>
    ''' Adds the interpolated Dx and Dy shifts to a point given in system.BaseCS, looking them up at
    ''' the point moved into system.gridCS. Returns three values with a zero height.
    ''' </summary>
    Private Function ApplyGrid(point As Double(), system As CoordinateSystemWithGrid) As Double()
        If point.Length = 2 Then
            point = {point(0), point(1), 0}
        End If
        Dim gridSys As Double()
        gridSys = CoordinateTransformationFactory.Create(system.BaseCS, system.gridCS).MathTransform.Transform(point)

        Dim valGridX As Double, valGridY As Double, valGridZ As Double
        valGridX = system.DxGrid.GetValue(gridSys(0), gridSys(1), Grids.InterpolationMethod.Bicubic).GetValueOrDefault() / 100.0
        valGridY = system.DyGrid.GetValue(gridSys(0), gridSys(1), Grids.InterpolationMethod.Bicubic).GetValueOrDefault() / 100.0

        If system.GeoidGrid IsNot Nothing Then
            valGridZ = system.GeoidGrid.GetValue(gridSys(0), gridSys(1), Grids.InterpolationMethod.Bicubic).GetValueOrDefault
        End If

        point = {point(0) + valGridX, point(1) + valGridY, 0.0}
        Return point
    End Function
#End Region

#Region "From Egsa Transforms"
    ''' <summary>
    ''' Inverts the NamedHatt_To_Egsa polynomial. The start solves only the linear terms
    ''' (coefficients 0 to 2) as a 2x2 system: b by elimination, then a by back-substitution. Each
    ''' pass adds the raw residual to the guess, so convergence relies on the polynomial changing
    ''' each output by about as much as its input. A(1) and the elimination denominator must be
    ''' nonzero.
    ''' </summary>
    Private Function Egsa_To_NamedHatt(point As Double(), dest As CoordinateSystemNamedHatt) As Double()
        Dim Eg_X As Double
        Dim Eg_Y As Double
        Dim a_local As Double
        Dim b_local As Double

        Eg_X = point(0)
        Eg_Y = point(1)

        'Initialize resulting variables
        b_local = (Eg_Y - dest.B(0) + dest.B(1) * dest.A(0) / dest.A(1) - dest.B(1) / dest.A(1) * Eg_X) / (-dest.B(1) * dest.A(2) / dest.A(1) + dest.B(2))
        ' eg1 ≈ A(0) + A(1) a + A(2) b solved for a.
        a_local = -(dest.A(0) + dest.A(2) * b_local - Eg_X) / dest.A(1)

        'Corrections of each step
        Dim delta_a, delta_b As Double

        'Trial and Error of Iteration
        Do

            ' The same forward polynomial as NamedHatt_To_Egsa, so the loop converges toward that
            ' method's inverse.
            Eg_X = dest.A(0) + dest.A(1) * a_local + dest.A(2) * b_local + _
                    dest.A(3) * a_local * a_local + dest.A(4) * b_local * b_local + _
                    dest.A(5) * a_local * b_local
            Eg_Y = dest.B(0) + dest.B(1) * a_local + dest.B(2) * b_local + _
                    dest.B(3) * a_local * a_local + dest.B(4) * b_local * b_local + _
                    dest.B(5) * a_local * b_local

            ' Residuals are in the coordinate units of the point; the loop ends only when both are
            ' under 0.001 and has no pass limit.
            delta_a = point(0) - Eg_X
            delta_b = point(1) - Eg_Y

            'Updates
            a_local += delta_a
            b_local += delta_b
        Loop Until Math.Abs(delta_a) < 0.001 And Math.Abs(delta_b) < 0.001

        ' Only the local x and y are returned.
        Return {a_local, b_local}

    End Function

    ''' <summary>
    ''' Uses the cached Proj_From_Greek_Grid transformation; dest selects it only on the first call.
    ''' </summary>
    Private Function Egsa_To_System(point As Double(), dest As ProjNet.CoordinateSystems.CoordinateSystem) As Double()
        point = Proj_From_Greek_Grid(dest).MathTransform.Transform(point)
        Return point
    End Function
#End Region


#End Region

#Region "Workhorse methods from wiki fortran code"

#Region "Inverse Fitting functions"
    ''' <summary>
    ''' Footpoint latitude for a transverse Mercator northing. The target arc is cphi = northing /
    ''' KAPPA0, the start is cphi / BIG_SEMIAXIS, and each pass adds (target - arc(phi)) / N(phi).
    ''' It stops when a step is no larger than 1e-17 or after 100 passes; that bound is below double
    ''' spacing for latitudes away from zero, so a step usually has to reach exactly zero. Example:
    ''' aphi = 0 gives cphi = 0 and bphi = 0, arc(0) = 0, and 0 is returned.
    ''' </summary>
    Private Function Fit(ByVal aphi As Double) As Double
        Dim bphi As Double ' New values of latitude gotten by iteration
        Dim cphi As Double

        cphi = aphi / MathTransformCustom.KAPPA0 ' The numerator to pass in conversion to conformal latitudes
        bphi = cphi / BIG_SEMIAXIS
        Dim i As Long
        Dim xphi As Double
        i = 0
        Do
            i += 1
            xphi = bphi
            'The meridian arc length
            bphi += (cphi - ellipsoid_arc(bphi)) / ellipsoid_main_normal_section_radius(bphi)

        Loop While Math.Abs(bphi - xphi) > 0.00000000000000001 And i < 100

        Return bphi
    End Function

    ''' <summary>
    ''' Meridian arc from the equator to Phi on the Bessel ellipsoid, as a series in e^2 up to e^8
    ''' with sines of even multiples of Phi. At Phi = 0 every term vanishes, so the arc is 0, and
    ''' the result is an odd function of Phi.
    ''' </summary>
    Private Function ellipsoid_arc(ByVal Phi As Double) As Double

        Dim eSq As Double = Get_E_2()
        Dim eSq_2 As Double = eSq * eSq
        Dim eSq_3 As Double = eSq_2 * eSq
        Dim eSq_4 As Double = eSq_3 * eSq

        ' The coefficients are recomputed on every call from the same fixed e^2; each is a
        ' truncated power series in e^2.
        Dim A0 As Double = 1 + 0.75 * eSq + 0.703125 * eSq_2 + 0.68359375 * eSq_3 + 0.67291259765625 * eSq_4
        Dim A2 As Double = 0.375 * eSq + 0.46875 * eSq_2 + 0.5126953125 * eSq_3 + 0.538330078125 * eSq_4
        Dim A4 As Double = 0.05859375 * eSq_2 + 0.1025390625 * eSq_3 + 0.25 * eSq_4
        Dim A6 As Double = 0.0113932291666667 * eSq_3 + 0.025634765625 * eSq_4
        Dim A8 As Double = 0.00240855150477123 * eSq_4

        Return BIG_SEMIAXIS * (1.0# - eSq) * (A0 * Phi _
                                - A2 * Math.Sin(2.0# * Phi) _
                                + A4 * Math.Sin(4.0# * Phi) _
                                - A6 * Math.Sin(6.0# * Phi) _
                                + A8 * Math.Sin(8.0# * Phi))

    End Function

    ''' <summary>
    ''' Second eccentricity squared. Dividing e^2 by (1 - f)^2 works because 1 - e^2 = (1 - f)^2,
    ''' and the flattening here is 1 / INV_F.
    ''' </summary>
    Private Function Get_ET_2() As Double

        ' Flattening of the Bessel 1841 ellipsoid
        Dim flat As Double = 0.003342773182174806
        Return Get_E_2() / ((1.0 - flat) * (1.0 - flat))
    End Function

    ''' <summary>
    ''' Square of the first eccentricity, held as a literal equal to 2f - f^2 for the flattening in
    ''' Get_ET_2.
    ''' </summary>
    Private Function Get_E_2() As Double
        Return 0.006674372231802117
    End Function

#End Region

#Region "Ellipsoid Functions"
    ''' <summary>
    ''' Meridian radius M = a(1 - e^2) / (1 - e^2 sin^2 Phi)^1.5. It is smallest at Phi = 0, about
    ''' 6334832, and grows toward the poles.
    ''' </summary>
    Private Function ellipsoid_meridian_radius(ByVal Phi As Double) As Double

        'E_2 = Square eccentricity of the Bessel ellipsoid

        Dim E_2 As Double

        E_2 = Get_E_2()

        Return BIG_SEMIAXIS * (1.0 - E_2) / (1.0 - E_2 * Math.Sin(Phi) * Math.Sin(Phi)) ^ 1.5

    End Function

    ''' <summary>
    ''' Prime vertical radius N = a / sqrt(1 - e^2 sin^2 Phi). It equals BIG_SEMIAXIS at Phi = 0 and
    ''' is never smaller than M at the same latitude.
    ''' </summary>
    Private Function ellipsoid_main_normal_section_radius(ByVal Phi As Double) As Double
        Dim E_2 As Double

        E_2 = Get_E_2()
        Return BIG_SEMIAXIS / Math.Sqrt(1.0 - E_2 * Math.Sin(Phi) * Math.Sin(Phi))
    End Function
#End Region

#End Region

#Region "Transform functions"

    ''' <summary>
    ''' Reverses this instance in place. The property getters rebuild a cached transformation only
    ''' when its field is Nothing, so without the resets below the old direction would keep being
    ''' used; the base transform is then rebuilt for the swapped pair.
    ''' </summary>
    Public Overrides Sub Invert()
        Dim s As ICoordinateSystem = sourceCS
        Dim d As ICoordinateSystem = destCS
        sourceCS = d
        destCS = s
        ' Invalidate all MathTransform and ProjTransform needed to completely make a pass
        _proj_greekGrid_to_dest = Nothing
        _proj_source_to_dest = Nothing
        _proj_source_to_greekGrid = Nothing

        ' Reconstruct path
        Source_Base_To_Dest_Base_Transform = CoordinateTransformationFactory.Create(sourceCS, destCS).MathTransform
    End Sub

    ''' <summary>
    ''' Leaves this instance untouched and returns a new one with the ends swapped, choosing the
    ''' constructor from the runtime types of the two systems. Returns Nothing if either system is
    ''' of neither kind. The new instance starts with empty caches.
    ''' </summary>
    Public Overrides Function Inverse() As IMathTransform
        Dim inv As IMathTransform
        If TypeOf Me.sourceCS Is CoordinateSystemBase AndAlso TypeOf Me.destCS Is CoordinateSystemBase Then
            inv = New MathTransformCustom(DirectCast(Me.destCS, CoordinateSystemBase), DirectCast(Me.sourceCS, CoordinateSystemBase))
        ElseIf TypeOf Me.sourceCS Is CoordinateSystemBase AndAlso TypeOf Me.destCS Is ProjNet.CoordinateSystems.CoordinateSystem Then
            inv = New MathTransformCustom(DirectCast(Me.destCS, ProjNet.CoordinateSystems.CoordinateSystem), DirectCast(Me.sourceCS, CoordinateSystemBase))
        ElseIf TypeOf Me.sourceCS Is ProjNet.CoordinateSystems.CoordinateSystem AndAlso TypeOf Me.destCS Is CoordinateSystemBase Then
            inv = New MathTransformCustom(DirectCast(Me.destCS, CoordinateSystemBase), DirectCast(Me.sourceCS, ProjNet.CoordinateSystems.CoordinateSystem))
        ElseIf TypeOf Me.sourceCS Is ProjNet.CoordinateSystems.CoordinateSystem AndAlso TypeOf Me.destCS Is ProjNet.CoordinateSystems.CoordinateSystem Then
            inv = New MathTransformCustom(DirectCast(Me.destCS, ProjNet.CoordinateSystems.CoordinateSystem), DirectCast(Me.sourceCS, ProjNet.CoordinateSystems.CoordinateSystem))
        Else
            inv = Nothing
        End If

        Return inv
    End Function

    ''' <summary>
    ''' CoordinateSystemNamedHatt is tested before CoordinateSystemHatt because a named system also
    ''' passes as a Hatt. Any unmatched source gives an empty array, as does an unmatched
    ''' destination in each handler.
    ''' </summary>
    Public Overrides Function Transform(point As Double()) As Double()
        If TypeOf sourceCS Is CoordinateSystemBessel Then
            Return TransformFromBessel(point)
        ElseIf TypeOf sourceCS Is CoordinateSystemEmp3 Then
            Return TransformFromEmp3(point)
        ElseIf TypeOf sourceCS Is CoordinateSystemNamedHatt Then
            Return TransformFromNamedHatt(point)
        ElseIf TypeOf sourceCS Is CoordinateSystemHatt Then
            Return TransformFromHatt(point)
        ElseIf TypeOf sourceCS Is CoordinateSystemWithGrid Then
            Return TransformFromWithGrid(point)
        ElseIf TypeOf sourceCS Is CoordinateSystem Then
            Return TransformFromSystem(point)
        End If

        Return {}
    End Function

    ''' <summary>
    ''' Named and plain Hatt destinations share Bessel_To_Hatt, since the local series reads only
    ''' the origin Phi and Lambda.
    ''' </summary>
    Private Function TransformFromBessel(point As Double()) As Double()
        If TypeOf destCS Is CoordinateSystemBessel Then
            Return Bessel_To_Bessel(point)
        ElseIf TypeOf destCS Is CoordinateSystemEmp3 Then
            Return Bessel_To_Emp3(point, DirectCast(destCS, CoordinateSystemEmp3))
        ElseIf TypeOf destCS Is CoordinateSystemNamedHatt Then
            Return Bessel_To_Hatt(point, DirectCast(destCS, CoordinateSystemHatt))
        ElseIf TypeOf destCS Is CoordinateSystemHatt Then
            Return Bessel_To_Hatt(point, DirectCast(destCS, CoordinateSystemHatt))
        ElseIf TypeOf destCS Is CoordinateSystemWithGrid Then
            Return Bessel_To_WithGrid(point, DirectCast(destCS, CoordinateSystemWithGrid))
        ElseIf TypeOf destCS Is CoordinateSystem Then
            Return Bessel_To_System(point, DirectCast(destCS, CoordinateSystem))
        End If

        Return {}
    End Function

    ''' <summary>
    ''' Every branch starts with Emp3_To_Bessel, directly or inside its pair method, so the central
    ''' meridian of sourceCS always applies.
    ''' </summary>
    Private Function TransformFromEmp3(point As Double()) As Double()
        If TypeOf destCS Is CoordinateSystemBessel Then
            Return Emp3_To_Bessel(point)
        ElseIf TypeOf destCS Is CoordinateSystemEmp3 Then
            Return Emp3_To_Emp3(point, DirectCast(destCS, CoordinateSystemEmp3))
        ElseIf TypeOf destCS Is CoordinateSystemNamedHatt Then
            Return Emp3_To_Hatt(point, DirectCast(destCS, CoordinateSystemHatt))
        ElseIf TypeOf destCS Is CoordinateSystemHatt Then
            Return Emp3_To_Hatt(point, DirectCast(destCS, CoordinateSystemHatt))
        ElseIf TypeOf destCS Is CoordinateSystemWithGrid Then
            Return Emp3_To_WithGrid(point, DirectCast(destCS, CoordinateSystemWithGrid))
        ElseIf TypeOf destCS Is CoordinateSystem Then
            Return Emp3_To_System(point, DirectCast(destCS, CoordinateSystem))
        End If

        Return {}
    End Function

    ''' <summary>
    ''' A named source reuses the plain Hatt paths for Bessel, Emp3 and Hatt destinations, and uses
    ''' its own A and B coefficients only for grid-corrected and ProjNet destinations.
    ''' </summary>
    Private Function TransformFromNamedHatt(point As Double()) As Double()
        If TypeOf destCS Is CoordinateSystemBessel Then
            Return Hatt_To_Bessel(DirectCast(sourceCS, CoordinateSystemNamedHatt), point)
        ElseIf TypeOf destCS Is CoordinateSystemEmp3 Then
            Return Hatt_To_Emp3(point, DirectCast(destCS, CoordinateSystemEmp3))
        ElseIf TypeOf destCS Is CoordinateSystemNamedHatt Then
            Return Hatt_To_Hatt(point, DirectCast(destCS, CoordinateSystemHatt))
        ElseIf TypeOf destCS Is CoordinateSystemHatt Then
            Return Hatt_To_Hatt(point, DirectCast(destCS, CoordinateSystemHatt))
        ElseIf TypeOf destCS Is CoordinateSystemWithGrid Then
            Return NamedHatt_To_WithGrid(point, DirectCast(destCS, CoordinateSystemWithGrid))
        ElseIf TypeOf destCS Is CoordinateSystem Then
            Return NamedHatt_To_System(point, DirectCast(destCS, CoordinateSystem))
        End If

        Return {}
    End Function

    ''' <summary>
    ''' Plain Hatt sources reach grid-corrected and ProjNet destinations through Bessel coordinates
    ''' and a looked-up named Hatt system.
    ''' </summary>
    Private Function TransformFromHatt(point As Double()) As Double()
        If TypeOf destCS Is CoordinateSystemBessel Then
            Return Hatt_To_Bessel(DirectCast(sourceCS, CoordinateSystemHatt), point)
        ElseIf TypeOf destCS Is CoordinateSystemEmp3 Then
            Return Hatt_To_Emp3(point, DirectCast(destCS, CoordinateSystemEmp3))
        ElseIf TypeOf sourceCS Is CoordinateSystemNamedHatt Then
            Return Hatt_To_Hatt(point, DirectCast(destCS, CoordinateSystemHatt))
        ElseIf TypeOf destCS Is CoordinateSystemHatt Then
            Return Hatt_To_Hatt(point, DirectCast(destCS, CoordinateSystemHatt))
        ElseIf TypeOf destCS Is CoordinateSystemWithGrid Then
            Return Hatt_To_WithGrid(point, DirectCast(destCS, CoordinateSystemWithGrid))
        ElseIf TypeOf destCS Is CoordinateSystem Then
            Return Hatt_To_System(point, DirectCast(destCS, CoordinateSystem))
        End If

        Return {}
    End Function

    ''' <summary>
    ''' Each branch removes the source grid shift first, so the rest of the path works in the
    ''' source's BaseCS.
    ''' </summary>
    Private Function TransformFromWithGrid(point As Double()) As Double()
        If TypeOf destCS Is CoordinateSystemBessel Then
            Return WithGrid_To_Bessel(point, DirectCast(destCS, CoordinateSystemBessel))
        ElseIf TypeOf destCS Is CoordinateSystemEmp3 Then
            Return WithGrid_To_Emp3(point, DirectCast(destCS, CoordinateSystemEmp3))
        ElseIf TypeOf destCS Is CoordinateSystemNamedHatt Then
            Return WithGrid_To_Hatt(point, DirectCast(destCS, CoordinateSystemHatt))
        ElseIf TypeOf destCS Is CoordinateSystemHatt Then
            Return WithGrid_To_Hatt(point, DirectCast(destCS, CoordinateSystemHatt))
        ElseIf TypeOf destCS Is CoordinateSystemWithGrid Then
            Return WithGrid_To_WithGrid(point, DirectCast(destCS, CoordinateSystemWithGrid))
        ElseIf TypeOf destCS Is CoordinateSystem Then
            Return WithGrid_To_System(point, DirectCast(destCS, CoordinateSystem))
        End If

        Return {}
    End Function

    ''' <summary>
    ''' Custom destinations are reached through Predefined.GreekGrid and a named Hatt system, while
    ''' another ProjNet system takes one direct ProjNet transformation.
    ''' </summary>
    Private Function TransformFromSystem(point As Double()) As Double()
        If TypeOf destCS Is CoordinateSystemBessel Then
            Return System_To_Bessel(point, DirectCast(destCS, CoordinateSystemBessel))
        ElseIf TypeOf destCS Is CoordinateSystemEmp3 Then
            Return System_To_Emp3(point, DirectCast(destCS, CoordinateSystemEmp3))
        ElseIf TypeOf destCS Is CoordinateSystemNamedHatt Then
            Return System_To_Hatt(point, DirectCast(destCS, CoordinateSystemHatt))
        ElseIf TypeOf destCS Is CoordinateSystemHatt Then
            Return System_To_Hatt(point, DirectCast(destCS, CoordinateSystemHatt))
        ElseIf TypeOf destCS Is CoordinateSystemWithGrid Then
            Return System_To_WithGrid(point, DirectCast(destCS, CoordinateSystemWithGrid))
        ElseIf TypeOf destCS Is CoordinateSystem Then
            Return System_To_System(point, DirectCast(sourceCS, CoordinateSystem), DirectCast(destCS, CoordinateSystem))
        End If

        Return {}
    End Function

#End Region

End Class
