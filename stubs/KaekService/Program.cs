// Stands in for the cadastre's parcel service (the INSPIRE cadastral parcels WFS on the internet that
// KtimaDGM's GmlReader asks): KaekService.exe [PORT] [parcels.geojson] answers on http://127.0.0.1:PORT/
// (any path) the GetFeature request GmlReader sends, from a local parcel file (GeoJSON in WGS84, each
// feature a polygon, holes allowed, with the properties KAEK and date), returning the parcels whose geometry
// meets the request's BBOX as GML.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Xml;
using NetTopologySuite.Features;
using NetTopologySuite.Geometries;
using NetTopologySuite.IO;
using Newtonsoft.Json;

namespace KaekService
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            int port = args.Length > 0 ? int.Parse(args[0], CultureInfo.InvariantCulture) : 8088;
            string file = args.Length > 1 ? args[1]
                : Path.Combine(Path.GetDirectoryName(typeof(Program).Assembly.Location), "parcels.geojson");
            using (var service = new ParcelService(file, port))
            {
                Console.WriteLine("{0} parcels from {1}; serving on {2}service (Ctrl+C ends)",
                    service.Count, file, service.Prefix);
                new ManualResetEvent(false).WaitOne();
            }
            return 0;
        }
    }

    /// <summary>The parcels of a file served on http://127.0.0.1:port/ until disposed.</summary>
    public sealed class ParcelService : IDisposable
    {
        const string Gml = "http://www.opengis.net/gml";
        const string Cp = "urn:x-inspire:specification:gmlas:CadastralParcels:3.0";
        const string Epsg4326 = "urn:ogc:def:crs:EPSG::4326";

        readonly List<(string Kaek, string Date, Polygon Polygon)> parcels = new List<(string, string, Polygon)>();
        readonly HttpListener listener = new HttpListener();
        readonly Thread thread;

        public string Prefix { get; }
        public int Count => parcels.Count;

        public ParcelService(string file, int port)
        {
            using (var reader = new JsonTextReader(new StreamReader(file)) { DateParseHandling = DateParseHandling.None })
            {
                foreach (IFeature feature in GeoJsonSerializer.Create().Deserialize<FeatureCollection>(reader))
                    for (int i = 0; i < feature.Geometry.NumGeometries; i++)
                        parcels.Add(((string)feature.Attributes["KAEK"], (string)feature.Attributes["date"],
                            (Polygon)feature.Geometry.GetGeometryN(i)));
            }
            Prefix = "http://127.0.0.1:" + port + "/";
            listener.Prefixes.Add(Prefix);
            listener.Start();
            thread = new Thread(Serve) { IsBackground = true };
            thread.Start();
        }

        void Serve()
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try { context = listener.GetContext(); }
                catch (Exception) { return; }
                try { Answer(context); }
                catch (Exception ex) { Write(context.Response, 500, "text/plain", ex.Message); }
            }
        }

        void Answer(HttpListenerContext context)
        {
            var query = context.Request.QueryString;
            string[] bbox = (query["BBOX"] ?? "").Split(',');
            // Only a GetFeature for cp:CadastralParcel with a five-part BBOX ending in the
            // EPSG:4326 URN is served, and other parameters, such as a feature limit, are not
            // read, so every matching parcel comes back. A real WFS also answers GetCapabilities
            // and reports errors as an XML exception report, where this stub sends plain text with
            // status 400 here or 500 from Serve.
            if (!string.Equals(query["SERVICE"], "WFS", StringComparison.OrdinalIgnoreCase)
                || !string.Equals(query["REQUEST"], "GetFeature", StringComparison.OrdinalIgnoreCase)
                || query["TYPENAME"] != "cp:CadastralParcel" || bbox.Length != 5 || bbox[4] != Epsg4326)
            {
                Write(context.Response, 400, "text/plain",
                    "Only GetFeature of cp:CadastralParcel with a BBOX in " + Epsg4326 + " is served");
                return;
            }
            // EPSG:4326 takes latitude first: BBOX=minLat,minLon,maxLat,maxLon,crs.
            double[] v = bbox.Take(4).Select(x => double.Parse(x, CultureInfo.InvariantCulture)).ToArray();
            Geometry box = new GeometryFactory().ToGeometry(new Envelope(v[1], v[3], v[0], v[2]));
            Write(context.Response, 200, "text/xml; charset=utf-8",
                FeatureCollection(parcels.Where(x => x.Polygon.Intersects(box))));
        }

        static string FeatureCollection(IEnumerable<(string Kaek, string Date, Polygon Polygon)> found)
        {
            var text = new StringBuilder();
            using (var xml = XmlWriter.Create(text, new XmlWriterSettings { OmitXmlDeclaration = true }))
            {
                xml.WriteStartElement("wfs", "FeatureCollection", "http://www.opengis.net/wfs");
                xml.WriteAttributeString("xmlns", "gml", null, Gml);
                xml.WriteAttributeString("xmlns", "cp", null, Cp);
                int id = 0;
                foreach (var parcel in found)
                {
                    // GmlReader reads the parcel's children by position: 1 date, 2 geometry, 5 KAEK.
                    xml.WriteStartElement("gml", "featureMember", Gml);
                    xml.WriteStartElement("cp", "CadastralParcel", Cp);
                    xml.WriteAttributeString("gml", "id", Gml, "CP." + ++id);
                    Envelope env = parcel.Polygon.EnvelopeInternal;
                    xml.WriteStartElement("gml", "boundedBy", Gml);
                    xml.WriteStartElement("gml", "Envelope", Gml);
                    xml.WriteAttributeString("srsName", Epsg4326);
                    xml.WriteElementString("gml", "lowerCorner", Gml, LatLon(env.MinX, env.MinY));
                    xml.WriteElementString("gml", "upperCorner", Gml, LatLon(env.MaxX, env.MaxY));
                    xml.WriteEndElement();
                    xml.WriteEndElement();
                    xml.WriteElementString("cp", "beginLifespanVersion", Cp, parcel.Date);
                    xml.WriteStartElement("cp", "geometry", Cp);
                    xml.WriteStartElement("gml", "Polygon", Gml);
                    xml.WriteAttributeString("srsName", Epsg4326);
                    Ring(xml, "exterior", parcel.Polygon.Shell);
                    foreach (var hole in parcel.Polygon.Holes)
                        Ring(xml, "interior", hole);
                    xml.WriteEndElement();
                    xml.WriteEndElement();
                    xml.WriteElementString("cp", "inspireId", Cp, "GR.CP." + parcel.Kaek);
                    xml.WriteElementString("cp", "label", Cp, parcel.Kaek);
                    xml.WriteElementString("cp", "nationalCadastralReference", Cp, parcel.Kaek);
                    xml.WriteEndElement();
                    xml.WriteEndElement();
                }
                xml.WriteEndElement();
            }
            return "<?xml version=\"1.0\" encoding=\"UTF-8\"?>" + text;
        }

        static void Ring(XmlWriter xml, string name, LinearRing ring)
        {
            xml.WriteStartElement("gml", name, Gml);
            xml.WriteStartElement("gml", "LinearRing", Gml);
            xml.WriteElementString("gml", "posList", Gml, string.Join(" ", ring.Coordinates.Select(c => LatLon(c.X, c.Y))));
            xml.WriteEndElement();
            xml.WriteEndElement();
        }

        static string LatLon(double lon, double lat) =>
            lat.ToString("R", CultureInfo.InvariantCulture) + " " + lon.ToString("R", CultureInfo.InvariantCulture);

        static void Write(HttpListenerResponse response, int status, string contentType, string body)
        {
            byte[] bytes = Encoding.UTF8.GetBytes(body);
            response.StatusCode = status;
            response.ContentType = contentType;
            response.ContentLength64 = bytes.Length;
            response.OutputStream.Write(bytes, 0, bytes.Length);
            response.Close();
        }

        public void Dispose()
        {
            listener.Close();
        }
    }
}
