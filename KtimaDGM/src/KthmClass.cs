/*
 * Reads the entities of one group of layers from the open drawing into NetTopologySuite
 * geometries, checks them, and marks each problem by adding a copy onto a red "Marksfor…" layer.
 * Create, or FromString which parses a settings string, stores the acceptance flags and then runs
 * CheckObjects followed by CheckTopo. CheckObjects tests each entity's type and erases blank
 * texts. CheckTopo converts entities into Geometries and text points into TxtGeometries, cuts
 * nested parcels out of their containers, and tests overlaps, crossings, duplicate texts and
 * dangling lines. Because the two checks are joined with &&, a failed CheckObjects leaves the
 * lists empty. Both checks select entities with a layer filter built from the comma-joined layer
 * names, so all of the class's layers are covered together.
 */
using System.Linq;
using Sydevex.Maps.Dwg;
using Sydevex.Maps.Topology;
using System.Collections.Generic;
using GeoAPI.Geometries;
using MessageBox = System.Windows.Forms.MessageBox;
using Gssoft.Gscad.Windows;
using System;
using NetTopologySuite.Geometries;

namespace KtimaDGM
{
    public class KthmClass
    {
        public class InvalidPolygonException : Exception
        {
            public InvalidPolygonException(string message) : base(message) { }
        }
        private const string markedLayer = "Marks";
        /// <summary>
        /// The layers are set only by Create and exposed through Layers as read-only. Their
        /// comma-joined form is the key that the checks compare against.
        /// </summary>
        private List<string> layers;
        /// <summary>
        /// These are the shape geometries, with texts and hatches left out. FixGeometries may
        /// replace items in place with holed polygons.
        /// </summary>
        public List<IGeometry> Geometries = new List<IGeometry>();
        /// <summary>
        /// These are text geometries whose UserData is the text's ObjectId. They are filled only
        /// when AcceptText is set.
        /// </summary>
        public List<IGeometry> TxtGeometries = new List<IGeometry>();
        public enum EntosEktosSxediouEnum { eNtos, eKtos }
        public enum PolylineAcceptEnum { DoNotAccept, AcceptPolyline, AcceptOnlyClosedPolyline }
        public IGeometryCollection GetGeometriesCollection() => new GeometryCollection(Geometries.ToArray());
        public System.Collections.ObjectModel.ReadOnlyCollection<string> Layers => layers.AsReadOnly();
        public PolylineAcceptEnum AcceptPolyline { get; private set; }
        public bool AcceptText { get; private set; }
        public bool AcceptOtherEntities { get; private set; }
        /// <summary>
        /// This holds the number of selected entities, blank texts included. It is set only when
        /// CheckObjects finds any.
        /// </summary>
        public int Count { get; internal set; }
        public bool AcceptPoint { get; private set; }
        /// <summary>
        /// This is true only when CheckObjects and then CheckTopo both return true.
        /// </summary>
        public bool IsOk { get; private set; }
        public bool MustFormPolygon { get; private set; }
    
        public bool CheckObjects()
        {
            string concatlayers = string.Join(",", layers);
            // In the layer filter, the comma-joined names act as a list of patterns, so entities
            // on any of the class's layers are selected.
            var selRes = Active.Editor.SelectAll(
                new global::Gssoft.Gscad.EditorInput.SelectionFilter(
                    new Gssoft.Gscad.DatabaseServices.TypedValue[1] { new Gssoft.Gscad.DatabaseServices.TypedValue((int)global::Gssoft.Gscad.DatabaseServices.DxfCode.LayerName, concatlayers) }));
            // A class with no entities passes.
            if (selRes.Status != Gssoft.Gscad.EditorInput.PromptStatus.OK)
                return true;
            using (Active.Document.LockDocument())
            {
                using (var tr = Active.Database.TransactionManager.StartTransaction())
                {
                    bool objectsOk = true;
                    this.Count = selRes.Value.GetObjectIds().Count();
                    foreach (var item in selRes.Value.GetObjectIds())
                    {
                        // Blank texts are erased but do not fail the check. Texts found when
                        // AcceptText is false fall through to the branches below.
                        if (this.AcceptText && item.ObjectClass.Name == "AcDbText")
                        {
                            var text = (Gssoft.Gscad.DatabaseServices.DBText)item.GetObject(Gssoft.Gscad.DatabaseServices.OpenMode.ForWrite, true);
                            if (String.IsNullOrEmpty(text.TextString) || String.IsNullOrWhiteSpace(text.TextString))
                                text.Erase(true);
                        }
                        else if (this.AcceptText && item.ObjectClass.Name == "AcDbMText")
                        {
                            var mtext = (Gssoft.Gscad.DatabaseServices.MText)item.GetObject(Gssoft.Gscad.DatabaseServices.OpenMode.ForWrite, true);
                            if (String.IsNullOrEmpty(mtext.Text) || String.IsNullOrWhiteSpace(mtext.Text))
                                mtext.Erase(true);
                        }
                        else if (item.ObjectClass.Name == "AcDbPolyline" && this.AcceptPolyline == PolylineAcceptEnum.AcceptPolyline)
                        {
                        }
                        else if (item.ObjectClass.Name == "AcDbPolyline" && this.AcceptPolyline == PolylineAcceptEnum.AcceptOnlyClosedPolyline)
                        {
                            var polyline = (Gssoft.Gscad.DatabaseServices.Polyline)item.GetObject(Gssoft.Gscad.DatabaseServices.OpenMode.ForRead);
                         
                            // An open polyline, or one with two vertices or fewer, cannot form a
                            // ring. A copy of it is marked, and the original stays.
                            if (!polyline.Closed || polyline.NumberOfVertices <= 2)
                            {
                                Gssoft.Gscad.DatabaseServices.Entity ent = (Gssoft.Gscad.DatabaseServices.Entity)polyline.Clone();
                                ToMarkNamedLayer(ent, $"Marksfor{polyline.Layer}");
                                objectsOk = false;
                            }
                        }
                        else if (this.AcceptOtherEntities)
                        {
                        }
                        else if (this.AcceptPoint && item.ObjectClass.Name == "AcDbPoint")
                        {
                        }
                        else
                        {
                            // Any entity that no flag accepts is copied onto the marks layer, and
                            // the check fails.
                            var ent = (Gssoft.Gscad.DatabaseServices.Entity)item.GetObject(Gssoft.Gscad.DatabaseServices.OpenMode.ForRead);
                            Gssoft.Gscad.DatabaseServices.Entity curEnt = (Gssoft.Gscad.DatabaseServices.Entity)ent.Clone();
                            ToMarkNamedLayer(curEnt, $"Marksfor{ent.Layer}");
                            objectsOk = false;
                        }
                    }
                    tr.Commit();
                    return objectsOk;
                }
            }
        }
    
       public bool CheckTopo()
        {
            var topologyTol = Properties.Settings.Default.ToleranceValueLib;
            var dwgToolbox = Active.LowConverter;
            var geomToolbox = Active.LowReverseConverter;
            System.Collections.Generic.List<IGeometry> geoms = new System.Collections.Generic.List<IGeometry>();
            string concatlayers = string.Join(",", layers);
    
            var selRes = Active.Editor.SelectAll(
                 new global::Gssoft.Gscad.EditorInput.SelectionFilter(
                     new Gssoft.Gscad.DatabaseServices.TypedValue[1] { new Gssoft.Gscad.DatabaseServices.TypedValue((int)global::Gssoft.Gscad.DatabaseServices.DxfCode.LayerName, concatlayers) }));
            if (selRes.Status != Gssoft.Gscad.EditorInput.PromptStatus.OK)
                return true;
            using (Active.Document.LockDocument())
            {
                using (var tr = Active.Database.TransactionManager.StartTransaction())
                {
    
                    foreach (var item in selRes.Value.GetObjectIds())
                    {
                        IGeometry geom = null;
                        // Hatches are skipped entirely and take part in no test.
                        if (item.ObjectClass.Name != "AcDbHatch")
                        {
                            if (item.ObjectClass.Name == "AcDbText")
                            {
                                var text = (Gssoft.Gscad.DatabaseServices.DBText)item.GetObject(Gssoft.Gscad.DatabaseServices.OpenMode.ForRead);
                                // Texts go into geoms for the duplicate-text test even when
                                // AcceptText is false. UserData carries the ObjectId that ReadText
                                // needs later.
                                geom = dwgToolbox.GetText(text).Geometry;
                                geom.UserData = item;
                                if (this.AcceptText)
                                    this.TxtGeometries.Add(geom);
                            }
                            else if (item.ObjectClass.Name == "AcDbMText")
                            {
                                var text = (Gssoft.Gscad.DatabaseServices.MText)item.GetObject(Gssoft.Gscad.DatabaseServices.OpenMode.ForRead);
                                geom = dwgToolbox.GetText(text).Geometry;
                                geom.UserData = item;
                                if (this.AcceptText)
                                    this.TxtGeometries.Add(geom);
                            }
                            else if (item.ObjectClass.Name == "AcDbPolyline" && this.AcceptPolyline == PolylineAcceptEnum.AcceptOnlyClosedPolyline
                                && ((Gssoft.Gscad.DatabaseServices.Polyline)item.GetObject(Gssoft.Gscad.DatabaseServices.OpenMode.ForRead)).NumberOfVertices > 2)
                            {
                                geom = dwgToolbox.GetGeometry((Gssoft.Gscad.DatabaseServices.Entity)item.GetObject(Gssoft.Gscad.DatabaseServices.OpenMode.ForRead));
                                var coos = geom.Coordinates;
                                // When the last two coordinates are equal, one is dropped. For
                                // example, A,B,C,A,A becomes A,B,C,A, which closes the ring once.
                                if (coos.Last().Equals2D(coos.Skip(coos.Length - 2).FirstOrDefault()))
                                {
                                    coos = coos.Take(coos.Length - 1).ToArray();
                                }
                                // A coordinate list that does not form a valid ring throws
                                // InvalidPolygonException out of CheckTopo, and with it out of
                                // Create.
                                geom = TryCreatePolygons(coos);
                                this.Geometries.Add(geom);
                            }
                            else if (concatlayers.Equals("BOUND_IMPL,BOUND_UNIMPL"))
                            {
                                // Every entity on the BOUND layers is cast to Polyline. Closed
                                // ones become polygons only when their last coordinate repeats;
                                // otherwise the line geometry is kept.
                                var pline = (Gssoft.Gscad.DatabaseServices.Polyline)item.GetObject(Gssoft.Gscad.DatabaseServices.OpenMode.ForRead);
                                geom = dwgToolbox.GetGeometry((Gssoft.Gscad.DatabaseServices.Entity)item.GetObject(Gssoft.Gscad.DatabaseServices.OpenMode.ForRead));
                                if (pline.Closed)
                                {
                                    var coos = geom.Coordinates;
                                    if (coos.Last().Equals2D(coos.Skip(coos.Length - 2).FirstOrDefault()))
                                    {
                                        coos = coos.Take(coos.Length - 1).ToArray();
                                        geom = TryCreatePolygons(coos);
                                    }
                                }
                                this.Geometries.Add(geom);
                            }
                            else
                            {
                                var ent = (Gssoft.Gscad.DatabaseServices.Entity)item.GetObject(Gssoft.Gscad.DatabaseServices.OpenMode.ForRead);
                                try
                                {
                                    geom = dwgToolbox.GetGeometry(ent);
                                }
                                catch (Exception)
                                {
                                    // When conversion fails, the entity's extents are used as a
                                    // closed outline, so the entity still takes part in the tests.
                                    var coos = new Coordinate[]
                                    {
                                      new Coordinate(ent.GeometricExtents.MinPoint.X, ent.GeometricExtents.MinPoint.Y),
                                      new Coordinate(ent.GeometricExtents.MinPoint.X, ent.GeometricExtents.MaxPoint.Y),
                                      new Coordinate(ent.GeometricExtents.MaxPoint.X, ent.GeometricExtents.MaxPoint.Y),
                                      new Coordinate(ent.GeometricExtents.MaxPoint.X, ent.GeometricExtents.MinPoint.Y),
                                      new Coordinate(ent.GeometricExtents.MinPoint.X, ent.GeometricExtents.MinPoint.Y)
                                    };
                                    geom = new LineString(coos);
                                }
                                this.Geometries.Add(geom);
                            }
                            // geoms keeps the geometries as converted, texts included, while
                            // FixGeometries changes only Geometries. The pair tests below
                            // therefore see the parcels before holes are cut.
                            if (geom != null)
                                geoms.Add(geom);
                        }
                    }
                    // A topology error while cutting nested polygons has already been shown to the
                    // user, and it ends the check.
                    if (!this.FixGeometries())
                        return false;
                    bool geometryOk = true;
                    // Pair tests are skipped for the combined layer groups, and also for any group
                    // that includes the BOUND layers.
                    if (!concatlayers.Equals("DGM_PROP_FINAL,PST_KAEK") && !concatlayers.Equals("AREA_A,AREA_A-labels")
                        && !concatlayers.Equals("AREA_D,AREA_D-labels") && !concatlayers.Contains("BOUND_IMPL,BOUND_UNIMPL"))
                    {
                        // the texts (their UserData is their ObjectId) too, for the check of identical texts at the same place
                        foreach (var g1 in geoms.Where(x => x.OgcGeometryType == OgcGeometryType.Polygon || x.OgcGeometryType == OgcGeometryType.MultiPolygon || x.UserData != null))
                        {
                            foreach (var g2 in geoms)
                            {
                                if (ReferenceEquals(g2, g1))
                                    continue;
                                // A line meeting a polygon or another line counts as a crossing.
                                // Point contacts are allowed unless MustFormPolygon is set.
                                if (g2.OgcGeometryType == OgcGeometryType.LineString && g1.OgcGeometryType != OgcGeometryType.Point)
                                {
                                    IGeometry intersections = g1.Intersection(g2);
                                    if (intersections.IsEmpty)
                                        continue;
                                    if (intersections.OgcGeometryType == OgcGeometryType.Point ||
                                       intersections.OgcGeometryType == OgcGeometryType.MultiPoint)
                                    {
                                        if (this.MustFormPolygon)
                                        {
                                            // Meeting points are allowed only where each point
                                            // touches both geometries, meaning at a line's end or
                                            // on a polygon's ring. A crossing in the middle of a
                                            // line is marked.
                                            if (intersections.Touches(g1) && intersections.Touches(g2))
                                                continue;
                                            else
                                            {
                                                for (int i = 0; i < intersections.NumGeometries; i++)
                                                {
                                                    var dbPoint = geomToolbox.GetDbPoint((IPoint)intersections.GetGeometryN(i));
                                                    ToMarkNamedLayer(dbPoint, $"Marksfor{concatlayers.Replace(",", "-")}");
                                                    geometryOk = false;
                                                }
                                            }
                                        }
                                        else
                                            continue;
                                    }
                                    else
                                    {
                                        // Line-shaped parts of the intersection are marked.
                                        // Against a polygon, these are the parts of the line that
                                        // lie inside it or along its ring.
                                        for (int i = 0; i < intersections.NumGeometries; i++)
                                        {
                                            if (intersections.GetGeometryN(i).OgcGeometryType == OgcGeometryType.LineString)
                                            {
                                                var pline = geomToolbox.GetPolyline((ILineString)intersections.GetGeometryN(i));
                                                ToMarkNamedLayer(pline, $"Marksfor{concatlayers.Replace(",", "-")}");
                                                geometryOk = false;
                                            }
                                        }
                                        continue;
                                    }
                                }
                                else if (g1.OgcGeometryType == OgcGeometryType.Polygon &&
                                        g2.OgcGeometryType == OgcGeometryType.Polygon)
                                {
                                    IGeometry intersections = g1.Intersection(g2);
                                    // Shrinking the overlap by a tenth of the tolerance drops
                                    // slivers and shared edges. For example, with tolerance 0.01
                                    // an overlap thinner than about 0.002 disappears.
                                    if (intersections.Buffer(-(topologyTol / 10)).IsEmpty)
                                        continue;
                                    // For layers other than these, any real overlap is marked
                                    // through each polygonal part's exterior ring.
                                    if (!concatlayers.Equals("DGM_PROP_FINAL") && !concatlayers.Equals("PST_KAEK")
                                        && !concatlayers.Equals("TOPO_PROP") && !concatlayers.Equals("TOPO_PROP_NEW")
                                        && !concatlayers.Contains("BOUND_IMPL,BOUND_UNIMPL"))
                                    {
                                        for (int i = 0; i < intersections.NumGeometries; i++)
                                        {
                                            var geomtry = intersections.GetGeometryN(i);
                                            if (geomtry.OgcGeometryType == OgcGeometryType.Polygon)
                                            {
                                                var polyline = geomToolbox.GetPolyline(((IPolygon)geomtry).ExteriorRing);
                                                ToMarkNamedLayer(polyline, $"Marksfor{concatlayers.Replace(",", "-")}");
                                                geometryOk = false;
                                            }
                                            else
                                                continue;
                                        }
                                    }
                                    else
                                    {
                                        // Parcel and boundary layers may nest one polygon fully
                                        // inside another. Only partial overlaps are marked.
                                        if (!g1.Contains(g2) && !g2.Contains(g1))
                                        {
                                            for (int i = 0; i < intersections.NumGeometries; i++)
                                            {
                                                var geomtry = intersections.GetGeometryN(i);
                                                if (geomtry.OgcGeometryType == OgcGeometryType.Polygon)
                                                {
                                                    var polyline = geomToolbox.GetPolyline(((IPolygon)geomtry).ExteriorRing);
                                                    ToMarkNamedLayer(polyline, $"Marksfor{concatlayers.Replace(",", "-")}");
                                                    geometryOk = false;
                                                }
                                                else
                                                    continue;
                                            }
                                        }
                                    }
                                }
                                else if (g2.OgcGeometryType == OgcGeometryType.Point && g2.UserData != null &&
                                        g1.OgcGeometryType == OgcGeometryType.Point)
                                {
                                    IGeometry intersections = g1.Intersection(g2);
                                    if (intersections.IsEmpty)
                                        continue;
                                    if (intersections.OgcGeometryType == OgcGeometryType.Point)
                                    {
                                        string text1 = ReadText(g1);
                                        string text2 = ReadText(g2);
                                        // Two texts at the same point with equal content fail the
                                        // check without adding a mark.
                                        if (text1 == text2)
                                            geometryOk = false;
                                    }
                                }
                                else if ((g1.OgcGeometryType != OgcGeometryType.LineString && g1.OgcGeometryType != OgcGeometryType.Point && g1.OgcGeometryType != OgcGeometryType.Polygon) ||
                                        (g2.OgcGeometryType != OgcGeometryType.LineString && g2.OgcGeometryType != OgcGeometryType.Point && g2.OgcGeometryType != OgcGeometryType.Polygon))
                                    throw new NotImplementedException("unexpected objects");
                            }
                        }
                    }
                    if (this.MustFormPolygon && !concatlayers.Equals("DGM_PROP_FINAL,PST_KAEK") && !concatlayers.Equals("AREA_A,AREA_A-labels")
                        && !concatlayers.Equals("AREA_D,AREA_D-labels"))
                    {
                        // Zero-length lines are left out. Polygon exterior rings are added so
                        // their edges can close against the lines.
                        var lines = geoms.Where(x => x.OgcGeometryType == OgcGeometryType.LineString && x.Length > 0).Select(x => (ILineString)x).ToList();
                        foreach (IGeometry x in geoms.Where(x => x.OgcGeometryType == OgcGeometryType.Polygon && x.Length > 0))
                            lines.Add(((IPolygon)x).ExteriorRing);
                        var breakedLines = CleanupOperations.BreakCrossing(lines.ToList());
                        // The pieces returned by BreakCrossing are turned into line strings and
                        // searched for dangles.
                        var dangles = getDangles(breakedLines.Select(x=>(ILineString)x.ToGeometry(Active.LowGeometryFactory)).ToList());

                        if (dangles != null)
                        {
                            // Any dangle fails the check, but only those longer than the tolerance
                            // are drawn as marks.
                            if (dangles.Any())
                            {
                                foreach (var item in dangles)
                                    if (item.Length > topologyTol) {
                                        var pline = geomToolbox.GetPolyline(item);
                                        ToMarkNamedLayer(pline, $"Marksfor{concatlayers.Replace(",", "-")}");
                                    }
                                        
                                geometryOk = false;
                            }
                        }
                    }
                    if (this.AcceptPolyline == PolylineAcceptEnum.AcceptOnlyClosedPolyline && !concatlayers.Equals("DGM_PROP_FINAL,PST_KAEK") && !concatlayers.Equals("AREA_A,AREA_A-labels") &&
                        !concatlayers.Equals("AREA_D,AREA_D-labels"))
                    {
                        IGeometry unionPolyline = null;
                        foreach (var line in geoms.Where(x => x.OgcGeometryType == OgcGeometryType.Polygon))
                        {
                            if (unionPolyline == null)
                            {
                                unionPolyline = line;
                                continue;
                            }
                            try
                            {
                                unionPolyline = unionPolyline.Union(line);
                            }
                            catch (Exception ex)
                            {
                                Active.Editor.WriteMessage($"\n{concatlayers}:{ex.Message}");
                            }
                        }
                    }
                    tr.Commit();
                    return geometryOk;
                }
            }
        }
    
        /// <summary>
        /// NetTopologySuite rejects a ring that is not closed or has too few coordinates. The
        /// coordinates are then listed in the exception message so the user can locate the entity.
        /// </summary>
        private static IGeometry TryCreatePolygons(Coordinate[] coos)
        {
            IGeometry geom = null;
            try
            {
                geom = new NetTopologySuite.Geometries.Polygon(new LinearRing(coos));
            }
            catch (Exception ex)
            {
                string coordString = string.Join("\n", coos.Select(x => x.X.ToString() + "," + x.Y.ToString()));
                throw new InvalidPolygonException($"Εμφανίζονται τα παρακάτω σφάλματα \n{ex.Message} \nγια το αντικείμενο με συντεταγμένες \n{coordString}");
            }
            return geom;
        }
    
        /// <summary>
        /// The flags are stored before the checks run, because both CheckObjects and CheckTopo read
        /// them.
        /// </summary>
        public static KthmClass Create(List<string> layerNames, PolylineAcceptEnum polylineAccept, bool acceptText, bool acceptOtherEntities, bool mustFormPolygon, bool acceptPoint)
        {
            KthmClass kthmClass = new KthmClass()
            {
                layers = layerNames,
                AcceptOtherEntities = acceptOtherEntities,
                AcceptPolyline = polylineAccept,
                AcceptText = acceptText,
                MustFormPolygon = mustFormPolygon,
                AcceptPoint = acceptPoint
            };
            // The && means CheckTopo runs only if CheckObjects passes. Otherwise Geometries and
            // TxtGeometries stay empty.
            kthmClass.IsOk = kthmClass.CheckObjects() && kthmClass.CheckTopo();
            return kthmClass;
        }
        private Gssoft.Gscad.DatabaseServices.Entity ToMarkNamedLayer(Gssoft.Gscad.DatabaseServices.Entity ent, string layerName)
        {
            using (Active.Document.LockDocument())
            {
                // The marks layer is created in colour index 1, which is red, with a heavy
                // lineweight.
                Active.CreateLayer(layerName, Gssoft.Gscad.Colors.Color.FromColorIndex(Gssoft.Gscad.Colors.ColorMethod.ByAci, 1), Gssoft.Gscad.DatabaseServices.LineWeight.LineWeight100);
                // Marked polylines are given a width of 0.2 so they stand out. Other entity kinds
                // keep their own width.
                if (ent.GetType() == typeof(Gssoft.Gscad.DatabaseServices.Polyline))
                {
                    ((Gssoft.Gscad.DatabaseServices.Polyline)ent).ConstantWidth = 0.2;
                }
                // The entity passed in is added to the drawing as it is. Callers pass clones or
                // newly built entities, so existing drawing entities are never moved.
                ent.Layer = layerName;
                Active.AppendEntity(ent);
                return ent;
            }
        }
    
        /// <summary>
        /// This works like DwgType.ReadText but chooses by the ObjectId's class name. Any other
        /// class gives null.
        /// </summary>
        public string ReadText(IGeometry geom)
        {
            using (var tr = Active.Database.TransactionManager.StartTransaction())
            {
                string result  = null;
                
                var objectId = (Gssoft.Gscad.DatabaseServices.ObjectId) geom.UserData;
                if (objectId.ObjectClass.Name == "AcDbText")
                {
                    var text = (Gssoft.Gscad.DatabaseServices.DBText) tr.GetObject(objectId, Gssoft.Gscad.DatabaseServices.OpenMode.ForRead);
                    result = text.TextString;
                }
                else if (objectId.ObjectClass.Name == "AcDbMText")
                {
                    var text = (Gssoft.Gscad.DatabaseServices.MText) tr.GetObject(objectId, Gssoft.Gscad.DatabaseServices.OpenMode.ForRead);
                     result = text.Contents;
                }
                tr.Commit();
                return result;
            }
        }
        public List<ILineString> getDangles(List<ILineString> geometries)
        {
            var polygonizer = new NetTopologySuite.Operation.Polygonize.Polygonizer();
            // With no lines, getDangles returns null rather than an empty list, and CheckTopo then
            // skips the dangle test.
            if (geometries.Count() == 0)
                return null;
            foreach (ILineString item in geometries)
            {
                // Each line makes a round trip through a drawing polyline before being added.
                // Zero-length lines are left out of the polygonizer.
                var g = Active.LowConverter.GetGeometry(Active.LowReverseConverter.GetPolyline(item));

                if (item.Length != 0)
                    polygonizer.Add(g);
            }
            
            // Dangles are the edges that have a free end and so cannot belong to any ring the
            // polygonizer forms.
            return polygonizer.GetDangles().ToList(); 
        }
        public static List<Gssoft.Gscad.DatabaseServices.Entity> GetEntity(IGeometry geometry)
        {
            var geomToolbox = Active.LowReverseConverter;
            List<Gssoft.Gscad.DatabaseServices.Entity> ret = new List<Gssoft.Gscad.DatabaseServices.Entity>();
            // Components are handled one at a time. A polygon gives only its exterior ring, so
            // holes are not marked, and types other than polygon, line and point are skipped.
            for (int i = 0; i < geometry.NumGeometries; i++)
            {
                var item = geometry.GetGeometryN(i);
                if (item.OgcGeometryType == OgcGeometryType.Polygon)
                {
                    var polygon = (IPolygon)item;
                    var pline = geomToolbox.GetPolyline(polygon.ExteriorRing);
                    ret.Add(pline);
                }
                else if (item.OgcGeometryType == OgcGeometryType.LineString)
                {
                    var lStr = (ILineString)item;
                    var pline = geomToolbox.GetPolyline(lStr);
                    ret.Add(pline);
                }
                else if (item.OgcGeometryType == OgcGeometryType.Point)
                {
                    var point = (IPoint)item;
                    var dbPoint = geomToolbox.GetDbPoint(point);
                    ret.Add(dbPoint);
                }
            }
            return ret;
        }
        private bool FixGeometries()
        {
            List<IGeometry> copyGeometries = new List<IGeometry>();
            copyGeometries.AddRange(Geometries);
            string concatlayers = string.Join(",", layers);
            // Only the four parcel layers are fixed. All other layers keep their polygons as
            // converted.
            if (concatlayers.Equals("DGM_PROP_FINAL") || concatlayers.Equals("PST_KAEK") ||
                concatlayers.Equals("TOPO_PROP") || concatlayers.Equals("TOPO_PROP_NEW"))
            {
                for (int i = 0; i < copyGeometries.Count; i++)
                {
                    // g1 starts from the current item and takes away, in turn, every other polygon
                    // it contains. For example, a parcel around a smaller parcel becomes a ring
                    // with a hole, while the smaller one is kept.
                    IGeometry g1 = Geometries[i];
                    foreach (IGeometry g2 in copyGeometries.Where(x => x != null))
                    {
                        try
                        {
                            // The Equals test leaves out the polygon itself and any identical copy
                            // of it.
                            if (g1.OgcGeometryType == OgcGeometryType.Polygon && g2.OgcGeometryType == OgcGeometryType.Polygon &&
                            !g1.Equals(g2) && g1.Contains(g2))
                                g1 = g1.Difference(g2);
                        }
                        catch (Exception ex)
                        {
                            // Only a topology error stops the fix, after its coordinates are
                            // shown. Any other exception skips that pair.
                            if (ex.GetType().Name == "TopologyException")
                            {
                                double x = ((NetTopologySuite.Geometries.TopologyException)ex).Coordinate.X;
                                double y = ((NetTopologySuite.Geometries.TopologyException)ex).Coordinate.Y;
                                MessageBox.Show($"Υπάρχει σφάλμα στo πολύγωνo στο σημείο με συντεταγμένες : \nX = {x}\n Y = {y}");
                                return false;
                            }
                        }
                    }
                    Geometries[i] = g1;
                }
            }
            return true;
        }
        
        public static KthmClass FromString(string str)
        {
            // The expected form is six fields separated by semicolons: the comma-separated layers,
            // a PolylineAcceptEnum name, then four booleans. An example is
            // "TOPO_PROP;AcceptOnlyClosedPolyline;True;False;True;False". With fewer fields,
            // indexing throws.
            var splitted = str.Split(';');
            var layers = splitted[0].Split(',').ToList();
            // A value that fails to parse becomes the default, either DoNotAccept or false, and no
            // error is raised.
            Enum.TryParse(splitted[1], out PolylineAcceptEnum polyAccept);
            bool.TryParse(splitted[2], out bool acceptText);
            bool.TryParse(splitted[3], out bool acceptOtherEntities);
            bool.TryParse(splitted[4], out bool mustFormPolygon);
            bool.TryParse(splitted[5], out bool acceptPoint);
            return Create(layers, polyAccept, acceptText, acceptOtherEntities, mustFormPolygon, acceptPoint);
        }
    }
}
