' Builds one shared set of coordinate systems and ready-made transformations for the Greek Grid
' (including a grid-corrected Hepos variant), Cyprus CGRS93, WGS84 and Web Mercator. All of it is
' built from WKT constants and embedded grid resources in the module constructor, which also
' creates the Hatt, Bessel and three Emp3 systems. Callers only read the resulting properties. Two
' plain data classes at the end hold a named point record with a list of coordinate rings.
Imports ProjNet.CoordinateSystems
Imports GeoAPI.CoordinateSystems
Imports GeoAPI.CoordinateSystems.Transformations
Imports System.IO
Imports Sydevex.Maps.Grids

Public Module Predefined
  ''' <summary>
  ''' Same Transverse Mercator parameters and authority code as WKT_GREEK_GRID; only the TOWGS84
  ''' clause differs, here with rotations and a scale term as well as shifts.
  ''' </summary>
  Private Const WKT_GREEK_GRID_HEPOS As String = "PROJCS[""GGRS87 / Greek Grid / Hepos"",GEOGCS[""GGRS87"",DATUM[""Greek_Geodetic_Reference_System_1987"",SPHEROID[""GRS 1980"",6378137,298.257222101,AUTHORITY[""EPSG"",""7019""]],TOWGS84[-203.437,73.461,243.594,-0.17,-0.06,-0.151,-0.294],AUTHORITY[""EPSG"",""6121""]],PRIMEM[""Greenwich"",0,AUTHORITY[""EPSG"",""8901""]],UNIT[""degree"",0.0174532925199433,AUTHORITY[""EPSG"",""9122""]],AUTHORITY[""EPSG"",""4121""]],PROJECTION[""Transverse_Mercator""],PARAMETER[""latitude_of_origin"",0],PARAMETER[""central_meridian"",24],PARAMETER[""scale_factor"",0.9996],PARAMETER[""false_easting"",500000],PARAMETER[""false_northing"",0],UNIT[""metre"",1,AUTHORITY[""EPSG"",""9001""]],AXIS[""Easting"",EAST],AXIS[""Northing"",NORTH],AUTHORITY[""EPSG"",""2100""]]"
  Private Const WKT_GREEK_GRID As String = "PROJCS[""GGRS87 / Greek Grid"",GEOGCS[""GGRS87"",DATUM[""Greek_Geodetic_Reference_System_1987"",SPHEROID[""GRS 1980"",6378137,298.257222101,AUTHORITY[""EPSG"",""7019""]],TOWGS84[-199.87,74.79,246.62,0,0,0,0],AUTHORITY[""EPSG"",""6121""]],PRIMEM[""Greenwich"",0,AUTHORITY[""EPSG"",""8901""]],UNIT[""degree"",0.0174532925199433,AUTHORITY[""EPSG"",""9122""]],AUTHORITY[""EPSG"",""4121""]],PROJECTION[""Transverse_Mercator""],PARAMETER[""latitude_of_origin"",0],PARAMETER[""central_meridian"",24],PARAMETER[""scale_factor"",0.9996],PARAMETER[""false_easting"",500000],PARAMETER[""false_northing"",0],UNIT[""metre"",1,AUTHORITY[""EPSG"",""9001""]],AXIS[""Easting"",EAST],AXIS[""Northing"",NORTH],AUTHORITY[""EPSG"",""2100""]]"
  ''' <summary>
  ''' Keeps the Greek Grid names and authority codes but has a zero TOWGS84 and a false northing of
  ''' -2000000, so its northings sit 2,000,000 m below those of a system with false northing 0 on
  ''' the same projection.
  ''' </summary>
  Private Const WKT_ITRF As String = "PROJCS[""GGRS87 / Greek Grid"",GEOGCS[""GGRS87"",DATUM[""Greek_Geodetic_Reference_System_1987"",SPHEROID[""GRS 1980"",6378137,298.257222101,AUTHORITY[""EPSG"",""7019""]],TOWGS84[0,0,0,0,0,0,0],AUTHORITY[""EPSG"",""6121""]],PRIMEM[""Greenwich"",0,AUTHORITY[""EPSG"",""8901""]],UNIT[""degree"",0.0174532925199433,AUTHORITY[""EPSG"",""9122""]],AUTHORITY[""EPSG"",""4121""]],PROJECTION[""Transverse_Mercator""],PARAMETER[""latitude_of_origin"",0],PARAMETER[""central_meridian"",24],PARAMETER[""scale_factor"",0.9996],PARAMETER[""false_easting"",500000],PARAMETER[""false_northing"",-2000000],UNIT[""metre"",1,AUTHORITY[""EPSG"",""9001""]],AXIS[""Easting"",EAST],AXIS[""Northing"",NORTH],AUTHORITY[""EPSG"",""2100""]]"
  ''' <summary>
  ''' Cyprus local Transverse Mercator on the WGS_1984 spheroid, with central meridian 33, false
  ''' easting 200000, false northing -3500000 and a seven-parameter TOWGS84.
  ''' </summary>
  Private Const WKT_CGRS93 As String = "PROJCS[""CGRS_1993_Cyprus_Local_Transverse_Mercator"",GEOGCS[""GCS_CGRS_1993"",DATUM[""D_Cyprus_Geodetic_Reference_System_1993"",SPHEROID[""WGS_1984"",6378137.0,298.257223563],TOWGS84[8.846,-4.394,-1.122,-0.00237,-0.146528,0.130428,0.783926]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]],PROJECTION[""Transverse_Mercator""],PARAMETER[""False_Easting"",200000.0],PARAMETER[""False_Northing"",-3500000.0],PARAMETER[""Central_Meridian"",33.0],PARAMETER[""Scale_Factor"",0.99995],PARAMETER[""Latitude_Of_Origin"",0.0],UNIT[""Meter"",1,AUTHORITY[""EPSG"",""9001""]],AXIS[""Easting"",EAST],AXIS[""Northing"",NORTH],AUTHORITY[""EPSG"",""6312""]]"
  ''' <summary>
  ''' Same projection parameters as WKT_CGRS93 but with no TOWGS84 clause, so transforms built from
  ''' it differ from the CGRS93 ones only in datum handling.
  ''' </summary>
  Private Const WKT_CGRS93_atlas As String = "PROJCS[""CGRS_1993_Cyprus_Local_Transverse_Mercato_atlasr"",GEOGCS[""GCS_CGRS_1993_atlas"",DATUM[""D_Cyprus_Geodetic_Reference_System_1993_atlas"",SPHEROID[""WGS_1984"",6378137.0,298.257223563]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]],PROJECTION[""Transverse_Mercator""],PARAMETER[""False_Easting"",200000.0],PARAMETER[""False_Northing"",-3500000.0],PARAMETER[""Central_Meridian"",33.0],PARAMETER[""Scale_Factor"",0.99995],PARAMETER[""Latitude_Of_Origin"",0.0],UNIT[""Meter"",1,AUTHORITY[""EPSG"",""9001""]],AXIS[""Easting"",EAST],AXIS[""Northing"",NORTH],AUTHORITY[""EPSG"",""63120""]]"

  ''' <summary>
  ''' Read-only auto-properties whose backing fields are assigned only in Sub New; after module
  ''' initialization they do not change.
  ''' </summary>
  Public ReadOnly Property GreekGrid As ICoordinateSystem
  Public ReadOnly Property ITRF As ProjectedCoordinateSystem
  Public ReadOnly Property CGRS93 As ProjectedCoordinateSystem
  Public ReadOnly Property CGRS93Atlas As ProjectedCoordinateSystem
  Public ReadOnly Property Wgs2GoogleMercator As ICoordinateTransformation
  Public ReadOnly Property GoogleMercator2Wgs As ICoordinateTransformation
  Public ReadOnly Property Egsa2Wgs As ICoordinateTransformation
  Public ReadOnly Property Egsa2GoogleMercator As ICoordinateTransformation
  Public ReadOnly Property Wgs2Egsa As ICoordinateTransformation
  Public ReadOnly Property GoogleMercator2Egsa As ICoordinateTransformation
  Public ReadOnly Property Hepos2Wgs As ICoordinateTransformation
  Public ReadOnly Property Hepos2GoogleMercator As ICoordinateTransformation
  Public ReadOnly Property GoogleMercator2Hepos As ICoordinateTransformation
  Public ReadOnly Property Wgs2Hepos As ICoordinateTransformation
  Public ReadOnly Property CGRS932Wgs As ICoordinateTransformation
  Public ReadOnly Property CGRS932GoogleMercator As ICoordinateTransformation
  Public ReadOnly Property GoogleMercator2CGRS93 As ICoordinateTransformation
  Public ReadOnly Property Wgs2CGRS93 As ICoordinateTransformation
  Public ReadOnly Property CGRS93Atlas2Wgs As ICoordinateTransformation
  Public ReadOnly Property CGRS93Atlas2GoogleMercator As ICoordinateTransformation
  Public ReadOnly Property GoogleMercator2CGRS93Atlas As ICoordinateTransformation
  Public ReadOnly Property Wgs2CGRS93Atlas As ICoordinateTransformation


  ''' <summary>
  ''' These custom systems are built in Sub New from the WKT constants, embedded grids and fixed
  ''' origin constants, not from the ProjNet factory alone.
  ''' </summary>
  Public ReadOnly Property GreekGridHepos As CoordinateSystemWithGrid
  Public ReadOnly Property HattNOA As CoordinateSystemHatt
  Public ReadOnly Property Bessel As CoordinateSystemBessel
  Public ReadOnly Property Emp3Center As CoordinateSystemEmp3
  Public ReadOnly Property Emp3West As CoordinateSystemEmp3
  Public ReadOnly Property Emp3East As CoordinateSystemEmp3

  ''' <summary>
  ''' NoaPhi is passed with the DDMMSSssssss type and BesselLambda0 with DDdddddddddd, so each
  ''' constant must be written in the notation its type tag declares.
  ''' </summary>
  Private Const NoaPhi As Double = 37.5820132
  Private Const BesselLambda0 = 23.7163375
  Private ReadOnly rFactory As New ProjNet.CoordinateSystems.CoordinateSystemFactory
  Private ReadOnly ctFactory As New CoordinateTransformationFactory

  ''' <summary>
  ''' Forwards both systems unchanged to CoordinateTransformationFactory.Create; every
  ''' transformation property in Sub New is built through here, so a change affects all of them.
  ''' </summary>
  Public Function Create(source As ICoordinateSystem, destination As ICoordinateSystem) As ICoordinateTransformation
    Return CoordinateTransformationFactory.Create(source, destination)
  End Function

  ''' <summary>
  ''' Module constructor, run once before first use of any member. Order matters: GreekGrid, ITRF,
  ''' CGRS93, CGRS93Atlas and GreekGridHepos must be assigned before the transforms that read them,
  ''' or Create would receive Nothing.
  ''' </summary>
  Sub New()
    ' CreateFromWkt returns ICoordinateSystem; CType throws InvalidCastException if the WKT does
    ' not parse to a projected system.
    _GreekGrid = CType(rFactory.CreateFromWkt(WKT_GREEK_GRID), ProjectedCoordinateSystem)
    _Bessel = New CoordinateSystemBessel(New GeographicCoordinate(BesselLambda0, GeographicCoordinate.GeographicCoordinateType.DDdddddddddd))
    ' Relies on an implicit narrowing conversion to ProjectedCoordinateSystem, which fails at run
    ' time in the same way as the CType above.
    _ITRF = rFactory.CreateFromWkt(WKT_ITRF)

    _CGRS93 = rFactory.CreateFromWkt(WKT_CGRS93)
    _CGRS93Atlas = rFactory.CreateFromWkt(WKT_CGRS93_atlas)


    ' Both grids come from embedded text resources, so the module needs no files on disk;
    ' StringReader lets SimpleValueGrid.FromFile parse them like file content.
    Dim gridEx As String = My.Resources.Resources.dE_2km_V1_0
    Dim gridEy As String = My.Resources.Resources.dN_2km_V1_0
    Dim fEx = New StringReader(gridEx)
    Dim fEy = New StringReader(gridEy)

    Dim dE As SimpleValueGrid = SimpleValueGrid.FromFile(fEx)
    Dim dN As SimpleValueGrid = SimpleValueGrid.FromFile(fEy)

    ' The Hepos system pairs the Hepos WKT with ITRF and the two parsed grids, so ITRF must
    ' already be built at this point.
    _GreekGridHepos = New CoordinateSystemWithGrid(rFactory.CreateFromWkt(WKT_GREEK_GRID_HEPOS), ITRF, dE, dN, Nothing)

    _HattNOA = New CoordinateSystemHatt(New GeographicCoordinate(NoaPhi, GeographicCoordinate.GeographicCoordinateType.DDMMSSssssss), New GeographicCoordinate(0.0))

    ' The three Emp3 zones differ only in the offset passed: 0 for centre, 3 for east and -3 for
    ' west.
    _Emp3Center = New CoordinateSystemEmp3("ΕΜΠ 3° ΚΕΝΤΡΙΚΗ ΖΩΝΗ (ΥΠΕΧΩΔΕ) - TM3", New GeographicCoordinate(0.0))
    _Emp3East = New CoordinateSystemEmp3("ΕΜΠ 3° ΑΝΑΤΟΛΙΚΗ ΖΩΝΗ (ΥΠΕΧΩΔΕ) - TM3", New GeographicCoordinate(3.0, GeographicCoordinate.GeographicCoordinateType.DDdddddddddd))
    _Emp3West = New CoordinateSystemEmp3("ΕΜΠ 3° ΔΥΤΙΚΗ ΖΩΝΗ (ΥΠΕΧΩΔΕ) - TM3", New GeographicCoordinate(-3.0, GeographicCoordinate.GeographicCoordinateType.DDdddddddddd))

    ' Each system gets forward and inverse transforms against WGS84 and Web Mercator, built as
    ' separate objects, not by inverting one another.
    _Wgs2GoogleMercator = Create(ProjNet.CoordinateSystems.GeographicCoordinateSystem.WGS84, ProjNet.CoordinateSystems.ProjectedCoordinateSystem.WebMercator)
    _GoogleMercator2Wgs = Create(ProjNet.CoordinateSystems.ProjectedCoordinateSystem.WebMercator, ProjNet.CoordinateSystems.GeographicCoordinateSystem.WGS84)

    _Egsa2Wgs = Create(GreekGrid, ProjNet.CoordinateSystems.GeographicCoordinateSystem.WGS84)
    _Egsa2GoogleMercator = Create(GreekGrid, ProjNet.CoordinateSystems.ProjectedCoordinateSystem.WebMercator)

    _Wgs2Egsa = Create(ProjNet.CoordinateSystems.GeographicCoordinateSystem.WGS84, GreekGrid)
    _GoogleMercator2Egsa = Create(ProjNet.CoordinateSystems.ProjectedCoordinateSystem.WebMercator, GreekGrid)

    _CGRS932Wgs = Create(CGRS93, ProjNet.CoordinateSystems.GeographicCoordinateSystem.WGS84)
    _CGRS932GoogleMercator = Create(CGRS93, ProjNet.CoordinateSystems.ProjectedCoordinateSystem.WebMercator)

    _Wgs2CGRS93 = Create(ProjNet.CoordinateSystems.GeographicCoordinateSystem.WGS84, CGRS93)
    _GoogleMercator2CGRS93 = Create(ProjNet.CoordinateSystems.ProjectedCoordinateSystem.WebMercator, CGRS93)

    _CGRS93Atlas2Wgs = Create(CGRS93Atlas, ProjNet.CoordinateSystems.GeographicCoordinateSystem.WGS84)
    _CGRS93Atlas2GoogleMercator = Create(CGRS93Atlas, ProjNet.CoordinateSystems.ProjectedCoordinateSystem.WebMercator)

    _Wgs2CGRS93Atlas = Create(ProjNet.CoordinateSystems.GeographicCoordinateSystem.WGS84, CGRS93Atlas)
    _GoogleMercator2CGRS93Atlas = Create(ProjNet.CoordinateSystems.ProjectedCoordinateSystem.WebMercator, CGRS93Atlas)


    ' These take GreekGridHepos as an ICoordinateSystem, so they depend on its construction above.
    _Hepos2Wgs = Create(GreekGridHepos, ProjNet.CoordinateSystems.GeographicCoordinateSystem.WGS84)
    _Hepos2GoogleMercator = Create(GreekGridHepos, ProjNet.CoordinateSystems.ProjectedCoordinateSystem.WebMercator)
    _GoogleMercator2Hepos = Create(ProjNet.CoordinateSystems.ProjectedCoordinateSystem.WebMercator, GreekGridHepos)
    _Wgs2Hepos = Create(ProjNet.CoordinateSystems.GeographicCoordinateSystem.WGS84, GreekGridHepos)
  End Sub
End Module

''' <summary>
''' Wraps a single Class1 record; nothing shown here fills or reads it.
''' </summary>
Public Class Rootobject
  Public Property Property1 As Class1
End Class

''' <summary>
''' Plain data record of an identifier, a name, Phi/Lambda and Alpha/Beta values, a type string and
''' a list of rings.
''' </summary>
Public Class Class1
  Public Property Id As String
  Public Property Name As String
  Public Property Phi As Double
  Public Property Lambda As Double
  Public Property Alpha As Double
  Public Property Beta As Double
  ''' <summary>
  ''' Each ring is a list of Double arrays; nothing shown fixes the array length or ring closure.
  ''' </summary>
  Public Property Ring As System.Collections.Generic.List(Of Double())
  Public Property Type As String
End Class
