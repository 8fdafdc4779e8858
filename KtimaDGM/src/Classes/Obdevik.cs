/*
 * Holds survey geometries, each tagged with a type and a list of codes, and builds the Greek
 * coordinate-table title for each type. ObdevikLabeler gives a named, labelled Point to each
 * distinct vertex across a whole set of geometries. AllPointsList first puts every vertex into one
 * KD-tree, merging vertices that fall within the tolerance. While doing so it places labels that
 * avoid both the boundaries and the labels already placed. GetObdevikWithNamedPoints then maps
 * each geometry's vertices back to the shared tree points and wraps them as ObdevikWithLabel. That
 * class can compress runs of consecutive labels into short strings.
 */
using GeoAPI;
using GeoAPI.Geometries;
using NetTopologySuite.Geometries;
using KtimaDGM.Geometries;
using KtimaDGM.Extensions;
using Sydevex.Maps.Extensions;
using NetTopologySuite.Algorithm;
using NetTopologySuite.Index.KdTree;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System;
using NetTopologySuite.LinearReferencing;
using NetTopologySuite.Operation.Distance;
using System.Linq;
using NetTopologySuite.Operation.Polygonize;
using Point = KtimaDGM.Geometries.Point;

namespace KtimaDGM.Classes
{
    public class Obdevik : ICloneable
    {
        public List<string> Codes { get; set; } = new List<string>();

        /// <summary>
        /// Reads Poly directly, so it throws when Poly is null.
        /// </summary>
        public bool IsPolygon => Poly.OgcGeometryType == OgcGeometryType.Polygon;

        public ObdevikTypeEnum ObdevikType { get; set; }

        public IGeometry Poly { get; set; }

        public bool IsOurs { get; set; }

        public bool ToBeCreated { get; set; }

        /// <summary>
        /// Joins the codes with "/": ["12","34"] becomes "12/34", and an empty list gives "".
        /// </summary>
        public string Code => string.Join("/", Codes);

        public double Area => Poly.Area;

        public enum ObdevikTypeEnum
        {
            TOPO_PROP,
            TOPO_PROP_NEW,
            PST_KAEK,
            DGM_PROP_FINAL,
            AREA_A,
            AREA_D,
            BLD,
            LINE_XM,
            VST,
            VST_FINAL,
            EAS,
            EAS_FINAL,
            LINE_XM_VST,
            DASIKA
        }

        /// <summary>
        /// Each enum member has its own branch. pstName is used only by the AREA_A and AREA_D
        /// titles, and a value outside the enum returns null.
        /// </summary>
        public string GetTableTitle(string pstName = "")
        {
            string result = null;

            if (ObdevikType == ObdevikTypeEnum.AREA_A)
            {
                string str = Code;

                // Drops the first six characters only when the code is longer than six:
                // "1234567890" becomes "7890", and a code of six or fewer characters is kept
                // whole.
                if (str.Length > 6) str = str.Substring(6, str.Length - 6);
                result = string
                    .Format("ΠΙΝΑΚΑΣ ΣΥΝΤΕΤΑΓΜΕΝΩΝ ΚΟΡΥΦΩΝ ΑΠΟΚΟΠΤΟΜΕΝΟΥ ΤΜΗΜΑΤΟΣ {0} ΑΠΟ ΚΑΕΚ {1}", str, pstName);
            }
            else if (ObdevikType == ObdevikTypeEnum.AREA_D)
            {
                string str = Code;
                if (str.Length > 6) str = str.Substring(6, str.Length - 6);
                result = string
                    .Format("ΠΙΝΑΚΑΣ ΣΥΝΤΕΤΑΓΜΕΝΩΝ ΚΟΡΥΦΩΝ ΔΙΕΚΔΙΚΟΥΜΕΝΟΥ ΤΜΗΜΑΤΟΣ {0} ΑΠΟ ΚΑΕΚ {1}", str, pstName);
            }
            else if (ObdevikType == ObdevikTypeEnum.DGM_PROP_FINAL)
            {
                result = string
                    .Format("ΠΙΝΑΚΑΣ ΣΥΝΤΕΤΑΓΜΕΝΩΝ ΚΟΡΥΦΩΝ ΤΕΛΙΚΟΥ ΓΕΩΤΕΜΑΧΙΟΥ ΜΕ ΚΑΕΚ {0} ΓΙΑ ΤΗΝ ΕΝΗΜΕΡΩΣΗ ΤΗΣ ΚΤΗΜΑΤΟΛΟΓΙΚΗΣ ΒΑΣΗΣ", Code);
            }
            else if (ObdevikType == ObdevikTypeEnum.PST_KAEK)
            {
                result = string.Format("ΠΙΝΑΚΑΣ ΣΥΝΤΕΤΑΓΜΕΝΩΝ ΚΟΡΥΦΩΝ ΑΡΧΙΚΟΥ ΓΕΩΤΕΜΑΧΙΟΥ ΜΕ ΚΑΕΚ {0} ", Code);
            }
            else if (ObdevikType == ObdevikTypeEnum.BLD)
            {
                result = string.Format("ΠΙΝΑΚΑΣ ΣΥΝΤΕΤΑΓΜΕΝΩΝ ΚΟΡΥΦΩΝ ΚΤΙΣΜΑΤΟΣ {0} ", Code);
            }
            else if (ObdevikType == ObdevikTypeEnum.TOPO_PROP)
            {
                result = "ΠΙΝΑΚΑΣ ΚΟΡΥΦΩΝ ΙΔΙΟΚΤΗΣΙΑΣ" + (string.IsNullOrEmpty(Code) ? "" : " ΜΕ ΚΩΔΙΚΟ " + Code);
            }
            else if (ObdevikType == ObdevikTypeEnum.TOPO_PROP_NEW)
            {
                result = "ΠΙΝΑΚΑΣ ΚΟΡΥΦΩΝ ΤΕΛΙΚΗΣ ΙΔΙΟΚΤΗΣΙΑΣ";
            }
            else if (ObdevikType == ObdevikTypeEnum.LINE_XM)
            {
                result = string.Format("ΠΙΝΑΚΑΣ ΣΥΝΤΕΤΑΓΜΕΝΩΝ ΓΡΑΜΜΗΣ ΠΟΥ ΕΠΙΦΕΡΕΙ ΧΩΡΙΚΗ ΜΕΤΑΒΟΛΗ");
            }
            else if (ObdevikType == ObdevikTypeEnum.LINE_XM_VST)
            {
                result = string.Format("ΠΙΝΑΚΑΣ ΣΥΝΤΕΤΑΓΜΕΝΩΝ ΓΡΑΜΜΗΣ ΠΟΥ ΕΠΙΦΕΡΕΙ ΧΩΡΙΚΗ ΜΕΤΑΒΟΛΗ ΣΤΙΣ ΚΑΘΕΤΕΣ");
            }
            else if (ObdevikType == ObdevikTypeEnum.VST)
            {
                result = string.Format("ΠΙΝΑΚΑΣ ΣΥΝΤΕΤΑΓΜΕΝΩΝ ΚΟΡΥΦΩΝ ΤΕΛΙΚΗΣ ΚΑΘΕΤΗΣ ΙΔΙΟΚΤΗΣΙΑΣ {0}", Code);
            }
            else if (ObdevikType == ObdevikTypeEnum.VST_FINAL)
            {
                result = string.Format(
                    "ΠΙΝΑΚΑΣ ΣΥΝΤΕΤΑΓΜΕΝΩΝ ΚΟΡΥΦΩΝ ΤΕΛΙΚΗΣ ΚΑΘΕΤΗΣ ΙΔΙΟΚΤΗΣΙΑΣ {0} ΓΙΑ ΤΗΝ ΕΝΗΜΕΡΩΣΗ ΤΗΣ ΚΤΗΜΑΤΟΛΟΓΙΚΗΣ ΒΑΣΗΣ",
                    Code);
            }
            else if (ObdevikType == ObdevikTypeEnum.EAS)
            {
                result = string.Format("ΠΙΝΑΚΑΣ ΣΥΝΤΕΤΑΓΜΕΝΩΝ ΚΟΡΥΦΩΝ ΤΕΛΙΚΗΣ ΔΟΥΛΕΙΑΣ {0}", Code);
            }
            else if (ObdevikType == ObdevikTypeEnum.EAS_FINAL)
            {
                result = string.Format(
                    "ΠΙΝΑΚΑΣ ΣΥΝΤΕΤΑΓΜΕΝΩΝ ΚΟΡΥΦΩΝ ΤΕΛΙΚΗΣ ΔΟΥΛΕΙΑΣ {0} ΓΙΑ ΤΗΝ ΕΝΗΜΕΡΩΣΗ ΤΗΣ ΚΤΗΜΑΤΟΛΟΓΙΚΗΣ ΒΑΣΗΣ",
                    Code);
            }
            else if (ObdevikType == ObdevikTypeEnum.DASIKA)
            {
                result = string.Format("ΠΙΝΑΚΑΣ ΣΥΝΤΕΤΑΓΜΕΝΩΝ ΤΜΗΜΑΤΟΣ {0}", Code);
            }

            return result;
        }

        /// <summary>
        /// A Polygon is rebuilt with its shell and every hole reversed as needed, so that each ring
        /// runs in the requested direction; holes follow the same direction as the shell. The
        /// result is a new instance even when nothing was reversed. Any other geometry type,
        /// including MultiPolygon, is returned unchanged.
        /// </summary>
        public IGeometry GetPoly(DirectionEnum direction)
        {
            if (Poly.OgcGeometryType == OgcGeometryType.Polygon)
            {
                List<ILinearRing> iLinearRings = new List<ILinearRing>();
                var poly1 = (IPolygon)Poly;
                var shell = poly1.Shell;
                if (GetPolyDirection(shell) != direction)
                    shell = (ILinearRing)shell.Reverse();
                foreach (var hole in poly1.Holes)
                    if (this.GetPolyDirection(hole) != direction)
                        iLinearRings.Add((ILinearRing)hole.Reverse());
                    else
                        iLinearRings.Add(hole);
                return new Polygon(shell, iLinearRings.ToArray());
            }

            return Poly;
        }

        public DirectionEnum GetPolyDirection(ILinearRing ring)
        {
            if (!ring.IsCCW)
                return DirectionEnum.CW;
            return DirectionEnum.CCW;
        }

        /// <summary>
        /// Shallow copy: the clone shares the same Codes list and geometry reference, so adding a
        /// code to the clone also changes the original.
        /// </summary>
        public object Clone()
        {
            return new Obdevik
            {
                Codes = Codes,
                ObdevikType = ObdevikType,
                IsOurs = IsOurs,
                ToBeCreated = ToBeCreated,
                Poly = Poly
            };
        }
    }

    public static class ObdevikLabeler
    {
        public enum PointNameTypeEnum
        {
            Alpha,
            alpha,
            Number
        }

        /// <summary>
        /// Equality is based on Type and Prefix, so distinct instances with equal values form one
        /// GroupBy key in AllPointsList and share one label counter.
        /// </summary>
        public class PointNameType
        {
            public PointNameTypeEnum Type { get; set; }

            public string Prefix { get; set; }

            public override bool Equals(object obj)
            {
                return obj is PointNameType type &&
                       Type == type.Type &&
                       Prefix == type.Prefix;
            }

            public override int GetHashCode()
            {
                var hashCode = 1249406046;
                hashCode = hashCode * -1521134295 + Type.GetHashCode();
                hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(Prefix);
                return hashCode;
            }

            public override string ToString()
            {
                return string.Join(", ", new[] { Prefix, Type.ToString() });
            }
        }

        /// <summary>
        /// The constructor copies Codes, type, IsOurs and Poly from the source. ToBeCreated keeps
        /// its default of false.
        /// </summary>
        public class ObdevikWithLabel : Obdevik
        {
            private readonly string _labelPartsDivider = ", ";

            private readonly List<List<Point>> listofNamedPoints = new List<List<Point>>();

            public ObdevikWithLabel(Obdevik obdevik, List<List<Point>> points)
            {
                Codes = obdevik.Codes;
                ObdevikType = obdevik.ObdevikType;
                IsOurs = obdevik.IsOurs;
                Poly = obdevik.Poly;

                // One list per ring, shell first and then holes, or a single list for a
                // non-polygon geometry.
                listofNamedPoints = points;
                this.parentgeotem = obdevik;
            }

            /// <summary>
            /// Flattens the rings in order into one list, rebuilt on every access.
            /// </summary>
            public ReadOnlyCollection<Point> ListOfNamedPoints => listofNamedPoints.SelectMany(x => x).ToList().AsReadOnly();

            public string NamedVertices => string.Join(_labelPartsDivider, ListOfNamedPoints.Select(x => x.Label.Text));

            /// <summary>
            /// Matches each ring coordinate to the first named point equal to it within toler;
            /// First throws if none matches. Then merges neighbouring vertices whose labels are
            /// adjacent in either direction into runs. For example, labels A,B,C,D,F give "A,...,D,
            /// F". The ring's closing coordinate is matched too, so the first label can appear
            /// again at the end.
            /// </summary>
            public string ZippedNamedVertices(ILinearRing LineRing, double toler)
            {
                List<string> labels = new List<string>();
                var Vertices = new List<Point>();

                foreach (var coo in LineRing.Coordinates.ToList())
                {
                    var point = ListOfNamedPoints.First(x => x.Equals2D(coo, toler));
                    Vertices.Add(point);
                }

                if (Vertices.Any())
                {
                    labels = new List<string>();
                    var index = 0;

                    var first = Vertices[index].Label.Text;
                    var last = string.Empty;
                    var index_diff = 1;

                    while (index < Vertices.Count - 1)
                    {
                        Point prop1, prop2;
                        prop1 = Vertices[index];
                        // The index moves forward inside the indexer, so each pass compares the
                        // pair (index, index+1).
                        prop2 = Vertices[index += 1];

                        if (prop2.IsNextInLabelPartFrom(prop1))
                        {
                            last = prop2.Label.Text;
                            index_diff++;
                        }
                        else if (prop2.PreviousInLabelPartFrom(prop1))
                        {
                            last = prop2.Label.Text;
                            index_diff++;
                        }
                        else
                        {
                            // The run is broken: emit it and start a new run at prop2.
                            labels.Add(FormPart(first, last, index_diff));
                            first = prop2.Label.Text;
                            last = string.Empty;
                            index_diff = 1;
                        }
                    }

                    // Emits the last open run, which the loop never flushes.
                    labels.Add(FormPart(first, last, index_diff));
                }

                return string.Join(_labelPartsDivider, labels);
            }

            private string FormPart(string first, string last, int elementsInSequence)
            {
                string betw;
                // One element gives just the first label, two give "A, B", and more give
                // "A,...,D". A count below 1 throws; ZippedNamedVertices always starts counting at
                // 1.
                if (elementsInSequence == 1 || string.IsNullOrEmpty(first)) betw = string.Empty;
                else if (elementsInSequence == 2) betw = _labelPartsDivider;
                else if (elementsInSequence > 2) betw = ",...,";
                else throw new ArgumentException("Number of elements in string sequence is invalid");

                return first + betw + last;
            }

            public Obdevik ParentObdevik => parentgeotem;

            private readonly Obdevik parentgeotem;
        }

        /// <summary>
        /// Stops at the first coordinate with no tree point within toler, so the returned list can
        /// be shorter than the ring.
        /// </summary>
        private static List<Point> PointsToLine(ILinearRing ring, KdTree<Point> all, double toler)
        {
            var lineOfPoints = new List<Point>();
            for (var x = 0; x < ring.NumPoints; x++)
            {
                if (ring.Coordinates[x] is CoordinateZ) ring.Coordinates[x].Z = 0;
                // Any Z value was set to 0 above; the lookup itself compares only X and Y.
                var p = all.GetPoint(ring.Coordinates[x], toler);
                if (p == null) break;
                var k = new Point(p);
                lineOfPoints.Add(k);
            }
            return lineOfPoints;
        }

        public static List<ObdevikWithLabel>
            GetObdevikWithNamedPoints(double toler, List<Obdevik> Geotems,
            SortedDictionary<Obdevik.ObdevikTypeEnum, PointNameType> types,
            DirectionEnum direction,
            double labelPointDistance,
            double height = 0,
            List<Point> poListToPopulate = null)
        {
            // The tree is built from all geometries first, so a vertex shared between them
            // resolves to the same labelled point.
            var all = AllPointsList(toler, Geotems, types, direction, labelPointDistance, height);
            var allObdevikWithLabel = new List<ObdevikWithLabel>();
            foreach (var obdevik in Geotems)
            {
                var points = new List<List<Point>>();
                var geom = obdevik.GetPoly(direction);
                var first = geom.Coordinates[0];
                var last = geom.Coordinates[geom.Coordinates.Count() - 1];
                // Only a closed Polygon is walked ring by ring. Every other geometry is walked
                // over its flattened coordinates into a single list, again stopping at the first
                // coordinate with no match.
                if (first.X == last.X && first.Y == last.Y && geom.GeometryType == "Polygon")
                {
                    var poly = (IPolygon)geom;
                    points.Add(PointsToLine(poly.Shell, all, toler));
                    poly.Holes.ToList().ForEach(x => points.Add(PointsToLine(x, all, toler)));
                }
                else
                {
                    var line = new List<Point>();
                    for (var i = 0; i < geom.Coordinates.Count(); i++)
                    {
                        var p = all.GetPoint(geom.Coordinates[i], toler);
                        if (p == null) break;
                        var k = new Point(p);
                        line.Add(k);
                    }

                    points.Add(line);
                }

                // Side effect: each polygon in the caller's list has its Poly replaced with the
                // reoriented geometry.
                if (obdevik.IsPolygon) obdevik.Poly = obdevik.GetPoly(direction);
                var g = new ObdevikWithLabel(obdevik, points);
                allObdevikWithLabel.Add(g);
            }

            // Receives the tree's own points, not the per-geometry Point objects built from them.
            if (poListToPopulate != null) poListToPopulate.AddRange(all.ToList());

            return allObdevikWithLabel;
        }

        /// <summary>
        /// Groups the geometries by their PointNameType. Each group numbers its new points from 0
        /// in the order the vertices are first met. A vertex already in the tree within toler is
        /// skipped, so the first geometry to reach a shared vertex decides its label and layer. A
        /// type missing from types throws KeyNotFoundException.
        /// </summary>
        private static KdTree<Point> AllPointsList(double toler,
            List<Obdevik> geotems,
            SortedDictionary<Obdevik.ObdevikTypeEnum, PointNameType> types,
            DirectionEnum direction,
            double labelPointDistance,
            double textHeight = 0)
        {
            var result = new KdTree<Point>();
            // Starts the avoid list with every boundary. Each label placed below adds its own box,
            // so later labels avoid earlier ones.
            var avoidMasked = new List<IGeometry>(geotems.Select(x => x.Poly.Boundary));

            foreach (var group in geotems
                .Select(obdevik => new {
                     P = obdevik.GetPoly(direction),
                     Type = types[obdevik.ObdevikType],
                     Obdevik = obdevik
                 })
                .GroupBy(g => g.Type))
            {
                var ind = 0;
                foreach (var obdevik in group)
                {
                    var poly = obdevik.P;
                    for (var i = 0; i < poly.NumPoints; i++)
                    {
                        if (result.GetPoint(poly.Coordinates[i], toler) == null)
                        {
                            var point = new Point
                            {
                                CoordinateValue = poly.Coordinates[i]
                            };

                            // Previous and next neighbours, wrapping around the closing duplicate.
                            // For 5 coordinates (4 distinct plus the closing one): at i=0 the
                            // neighbours are 3 and 1, and at i=4 they are 3 and 1.
                            var triplecoo = new[] { poly.Coordinates[i == 0 ? poly.NumPoints - 2 : i - 1], point.CoordinateValue, poly.Coordinates[i == poly.NumPoints - 1 ? 1 : i + 1] };
                            point.CreateLabel(triplecoo,
                                direction,
                                labelPointDistance,
                                avoidMasked,
                                textHeight * 1.5,
                                textHeight);

                            point.Label.LabelIndex = ind++;

                            Obdevik.ObdevikTypeEnum type = obdevik.Obdevik.ObdevikType;
                            point.PointNameType = obdevik.Type;
                            point.SetPointLayer(type);

                            //mask the area!!
                            //masked areas to be avoided
                            var areaOfLabel = textHeight * 0.75 * point.Label.Text.Length;
                            // The box is 0.75·textHeight wide per character and textHeight tall,
                            // centred on the label envelope. For textHeight 2 and label "12" it is
                            // 3 wide and 2 tall.
                            var envelopeOfLabel = new Envelope(point.Label.LabelEnvelop.Centre.X - areaOfLabel / 2, point.Label.LabelEnvelop.Centre.X + areaOfLabel / 2,
                                point.Label.LabelEnvelop.Centre.Y - textHeight / 2, point.Label.LabelEnvelop.Centre.Y + textHeight / 2);

                            avoidMasked.Add(envelopeOfLabel.ToPolygon().Boundary);

                            result.Insert(point, point);
                        }
                    }
                }
            }

            return result;
        }


        /// <summary>
        /// Queries an envelope covering the whole double range so that every stored point is
        /// returned.
        /// </summary>
        private static List<Point> ToList(this KdTree<Point> tree)
        {
            var enve = new Envelope(double.MinValue, double.MaxValue, double.MinValue, double.MaxValue);
            return tree.Query(enve).Select(x => x.Data).ToList();
        }

        /// <summary>
        /// Returns null for an empty tree. Otherwise it queries a square of side 2·toler and keeps
        /// the first hit closer than toler on both axes, a square test rather than a circle. The
        /// comparison is strict, so toler 0 never matches.
        /// </summary>
        private static Point GetPoint(this KdTree<Point> tree, Coordinate coo, double toler)
        {
            if (tree.IsEmpty) return null;
            var res = tree.Query(new Envelope(coo.X - toler, coo.X + toler, coo.Y - toler, coo.Y + toler));
            var result = res.FirstOrDefault(x => Math.Abs(x.Coordinate.X - coo.X) < toler && Math.Abs(x.Coordinate.Y - coo.Y) < toler);
            if (result != null) return result.Data;
            return null;
        }
    }
}
