using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Threading;
using Form = System.Windows.Forms.Form;
using Timer = System.Windows.Forms.Timer;
using Gssoft.Gscad.ApplicationServices;
using Gssoft.Gscad.DatabaseServices;
using Gssoft.Gscad.Geometry;
using KaekService;
using KtimaDGM.Classes;
using KtimaDGM.Properties;
using Xunit;

namespace KtimaDGM.Tests.Plugin
{
    /// <summary>
    /// KTM_GetKaek behind the licence check and its dialog: the parcels of the search area asked from the parcel
    /// service (the stand-in, on a free local port, serving the shipped parcel file) and drawn on PST_KAEK.
    /// </summary>
    public class GetKaekTests : IDisposable
    {
        readonly string url = Settings.Default.KaekServiceUrl;
        readonly TextWriter stdout = Console.Out;
        readonly StringWriter messages = new StringWriter();

        public GetKaekTests()
        {
            Application.DocumentManager.Add("");
            Console.SetOut(messages);
        }

        public void Dispose()
        {
            Console.SetOut(stdout);
            Settings.Default.KaekServiceUrl = url;
        }

        static int FreePort()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        static ParcelService StartService()
        {
            string bin = Path.GetDirectoryName(typeof(GetKaekTests).Assembly.Location);
            var service = new ParcelService(Path.Combine(bin, "parcels.geojson"), FreePort());
            Settings.Default.KaekServiceUrl = service.Prefix + "service";
            return service;
        }

        // By default the search area over parcels 050681203001 (476000-476030) and 050681203002 (476030-476060,
        // arc side east), both 4204000-4204025.
        static Polyline Area(params (double, double)[] corners)
        {
            var area = new Polyline();
            if (corners.Length == 0)
                corners = new[] { (476010.0, 4204005.0), (476045.0, 4204005.0), (476045.0, 4204020.0), (476010.0, 4204020.0) };
            for (int i = 0; i < corners.Length; i++)
                area.AddVertexAt(i, new Point2d(corners[i].Item1, corners[i].Item2), 0, 0, 0);
            area.Closed = true;
            return area;
        }

        static void GetKaek(Polyline area, bool crop)
        {
            var polyGeom = Active.LowConverter.GeometryFactory.CreatePolygon(Active.LowConverter.GetLineString(area).CoordinateSequence);
            HelpingTools.AppendResults(1.5, area, crop, GetKaeks.GetKaeksMain(polyGeom, 1.5));
        }

        static (List<Polyline> Parcels, List<DBText> Texts) PstKaek()
        {
            using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
            {
                var parcels = HelpingTools.GetEntities("PST_KAEK").Select(x => (Polyline)tr.GetObject(x, OpenMode.ForRead)).ToList();
                var texts = HelpingTools.GetTxtEntities("PST_KAEK").Select(x => (DBText)tr.GetObject(x, OpenMode.ForRead)).ToList();
                tr.Commit();
                return (parcels.OrderBy(x => x.GetPoint2dAt(0).X).ToList(), texts.OrderBy(x => x.TextString).ToList());
            }
        }

        [Fact]
        public void AnAreaOverTwoParcelsDrawsBothWithTheirKaekAndDates()
        {
            using (StartService())
                GetKaek(Area(), false);

            var (parcels, texts) = PstKaek();
            Assert.Equal(new[] { "050681203001", "050681203002" }, texts.Select(x => x.TextString));
            Assert.All(texts, x => Assert.Equal(1.5, x.Height));
            Assert.Equal(2, parcels.Count);
            Assert.All(parcels, x => Assert.True(x.Closed));
            // The parcel file's WGS84 corners come back in EGSA87.
            var first = Enumerable.Range(0, parcels[0].NumberOfVertices).Select(parcels[0].GetPoint2dAt).ToList();
            foreach (var corner in new[] { new Point2d(476000, 4204000), new Point2d(476030, 4204000), new Point2d(476030, 4204025), new Point2d(476000, 4204025) })
                Assert.Contains(first, x => x.GetDistanceTo(corner) < 0.01);
            Assert.Equal(750, parcels[0].Area, 0);
            Assert.True(texts[0].Position.X > 476000 && texts[0].Position.X < 476030);
            Assert.True(texts[1].Position.X > 476030 && texts[1].Position.X < 476064);
            Assert.Contains("Ημερομηνία(ες) τελευταίας ενημέρωσης : 14/5/2019,2/11/2021", messages.ToString());
        }

        // The triangle's box also meets 050681203003 (north of 001), the triangle does not: crop leaves it out.
        // 001, 002 and 050681203005 (north of 002) cover the triangle.
        [Fact]
        public void CropClipsTheParcelsToTheArea()
        {
            using (StartService())
                GetKaek(Area((476010, 4204005), (476045, 4204005), (476045, 4204028)), true);

            var (parcels, texts) = PstKaek();
            Assert.Equal(new[] { "050681203001", "050681203002", "050681203005" }, texts.Select(x => x.TextString));
            Assert.Equal(3, parcels.Count);
            Assert.Equal(35 * 23 / 2.0, parcels.Sum(x => x.Area), 2);
        }

        // A feature GmlReader cannot read (here one without geometry) comes back as an error result: it is left
        // out, and the parcels before and after it are kept.
        [Fact]
        public void AFeatureWithoutGeometryIsLeftOutAndTheParcelsAroundItKept()
        {
            const string parcel = "<gml:featureMember><cp:CadastralParcel><gml:boundedBy/><cp:beginLifespanVersion>2019-05-14T00:00:00Z</cp:beginLifespanVersion>"
                + "<cp:geometry><gml:Polygon><gml:exterior><gml:LinearRing><gml:posList>37.985922801 23.728400129 37.985923589 23.728741755 "
                + "37.986148908 23.728740925 37.98614812 23.728399299 37.985922801 23.728400129</gml:posList></gml:LinearRing></gml:exterior></gml:Polygon></cp:geometry>"
                + "<cp:inspireId/><cp:label/><cp:nationalCadastralReference>{0}</cp:nationalCadastralReference></cp:CadastralParcel></gml:featureMember>";
            string gml = "<wfs:FeatureCollection xmlns:wfs='http://www.opengis.net/wfs' xmlns:gml='http://www.opengis.net/gml' xmlns:cp='cp'>"
                + string.Format(parcel, "050681203001")
                + "<gml:featureMember><cp:CadastralParcel><gml:boundedBy/><cp:beginLifespanVersion>2019-05-14T00:00:00Z</cp:beginLifespanVersion>"
                + "</cp:CadastralParcel></gml:featureMember>" + string.Format(parcel, "050681203002") + "</wfs:FeatureCollection>";
            var listener = new HttpListener();
            listener.Prefixes.Add("http://127.0.0.1:" + FreePort() + "/");
            listener.Start();
            ThreadPool.QueueUserWorkItem(_ =>
            {
                var context = listener.GetContext();
                byte[] bytes = Encoding.UTF8.GetBytes(gml);
                context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                context.Response.Close();
            });
            Settings.Default.KaekServiceUrl = listener.Prefixes.First() + "service";
            List<GmlReader.Result> found;
            try
            {
                found = GetKaeks.GetKaeksMain(Active.LowConverter.GetGeometry(Area()), 1.5);
            }
            finally
            {
                listener.Close();
            }

            Assert.Equal(new[] { "050681203001", "050681203002" }, found.Select(x => x.Kaek));
        }

        [Fact]
        public void AServiceThatDoesNotAnswerSaysSoAndFindsNothing()
        {
            Settings.Default.KaekServiceUrl = "http://127.0.0.1:" + FreePort() + "/service";
            string shown = null;
            var timer = new Timer { Interval = 50 };
            timer.Tick += (s, e) =>
            {
                foreach (Form box in System.Windows.Forms.Application.OpenForms.Cast<Form>().Where(x => x.GetType().Name == "MessageBoxForm").ToList())
                {
                    shown = (string)box.GetType().GetProperty("UIAMessage", BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic).GetValue(box);
                    box.Close();
                }
            };
            timer.Start();
            List<GmlReader.Result> found;
            try
            {
                found = GetKaeks.GetKaeksMain(Active.LowConverter.GetGeometry(Area()), 1.5);
            }
            finally
            {
                timer.Dispose();
            }

            Assert.Equal("Δεν είναι δυνατή η σύνδεση με τον διακομιστή", shown);
            Assert.Empty(found);
        }
    }
}
