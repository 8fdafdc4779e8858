// Stand-in for GeoAPI 1.7 (not served): the project's files name GeoAPI's interfaces; these global
// aliases point each name at the NetTopologySuite 2 / ProjNET 2 type that replaced it.
global using IGeometry = NetTopologySuite.Geometries.Geometry;
global using IPoint = NetTopologySuite.Geometries.Point;
global using ILineString = NetTopologySuite.Geometries.LineString;
global using ILinearRing = NetTopologySuite.Geometries.LinearRing;
global using IPolygon = NetTopologySuite.Geometries.Polygon;
global using IMultiPoint = NetTopologySuite.Geometries.MultiPoint;
global using IMultiLineString = NetTopologySuite.Geometries.MultiLineString;
global using IMultiPolygon = NetTopologySuite.Geometries.MultiPolygon;
global using IGeometryCollection = NetTopologySuite.Geometries.GeometryCollection;
global using IGeometryFactory = NetTopologySuite.Geometries.GeometryFactory;
global using IPrecisionModel = NetTopologySuite.Geometries.PrecisionModel;
global using ICoordinateSequence = NetTopologySuite.Geometries.CoordinateSequence;
global using ICoordinateSystem = ProjNet.CoordinateSystems.CoordinateSystem;
global using IMathTransform = ProjNet.CoordinateSystems.Transformations.MathTransform;
global using ICoordinateTransformation = ProjNet.CoordinateSystems.Transformations.ICoordinateTransformation;
global using ICoordinateTransformationFactory = ProjNet.CoordinateSystems.Transformations.CoordinateTransformationFactory;
global using TransformType = ProjNet.CoordinateSystems.Transformations.TransformType;

namespace GeoAPI { }
namespace GeoAPI.Geometries { }
namespace GeoAPI.CoordinateSystems { }
namespace GeoAPI.CoordinateSystems.Transformations { }
namespace GeoAPI.IO { }
