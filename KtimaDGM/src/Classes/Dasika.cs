/*
 * Classifies land parcels against forest-map shapefiles and produces the pieces and the
 * declaration text for a diagram. ShpTest checks a shapefile before it is used. DasikaList decides
 * which files play the posted (ana) and ratified (kyr) roles, possibly asking the user, and hands
 * them to ComputeDasika. ComputeDasika reads the features that touch the parcels through
 * GetDasika, splits each parcel into DasikoObdevik pieces through STR-tree queries in Operation,
 * drops thin slivers and numbers the rest with CalculateCodes. GetDeclaration later turns labeled
 * pieces into one sentence per classification and validity group.
 */
using Sydevex.Maps;
using Sydevex.Maps.Extensions;
using GeoAPI.Geometries;
using NetTopologySuite.Geometries;
using NetTopologySuite.Index.Strtree;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows.Forms;

namespace KtimaDGM.Classes
{
    public static class Dasika
    {
        /// <summary>
        /// Forest-classification categories read from the KATHGORDX column. Enum.TryParse matches
        /// the column text against these member names, so the values must use exactly these Greek
        /// letters.
        /// </summary>
        public enum DasikosXarakthrismosEnum
        {
            ΔΔ, 
            ΔΑ, 
            ΑΔ,  
            ΑΑ, 
            ΠΔ, 
            ΠΑ, 
            ΠΧ, 
            ΑΝ, 
            ΧΧ, 
            ΧΑ, 
            ΑΧ,
            ΑΛ
        }

        /// <summary>
        /// Validity of a piece: Prosorini goes with the posted map and Oristiki with the ratified
        /// one. Prosorini is the zero value, so a DasikoObdevik whose Isxys is never set counts as
        /// provisional.
        /// </summary>
        public enum IsxysEnum
        {
            Prosorini, 
            Oristiki
        }

        /// <summary>
        /// Chooses how GetDasika groups its matches: Xarakthras merges them by forest flag,
        /// Xarakthrismos by category, and None returns each feature as it is.
        /// </summary>
        public enum EndiaferonEnum
        {
            Xarakthras,
            Xarakthrismos, 
            None
        }

        /// <summary>
        /// Categories that count as forest; the DasikoObdevik.Type setter derives IsDasiko from
        /// membership in this list. Together with MhDasikosXarakthrismos it covers each enum value
        /// exactly once, ten here and two there.
        /// </summary>
        public static readonly ReadOnlyCollection<DasikosXarakthrismosEnum> DasikosXarakthrismos = 
            new List<DasikosXarakthrismosEnum>() { DasikosXarakthrismosEnum.ΑΔ, DasikosXarakthrismosEnum.ΑΝ, DasikosXarakthrismosEnum.ΑΧ, DasikosXarakthrismosEnum.ΔΑ, DasikosXarakthrismosEnum.ΔΔ, DasikosXarakthrismosEnum.ΠΔ, DasikosXarakthrismosEnum.ΠΧ, DasikosXarakthrismosEnum.ΧΑ, DasikosXarakthrismosEnum.ΧΧ, DasikosXarakthrismosEnum.ΑΛ }.AsReadOnly();

        public static readonly ReadOnlyCollection<DasikosXarakthrismosEnum> MhDasikosXarakthrismos = 
            new List<DasikosXarakthrismosEnum>() { DasikosXarakthrismosEnum.ΑΑ, DasikosXarakthrismosEnum.ΠΑ }.AsReadOnly();

        /// <summary>
        /// Attribute column holding the category text; ShpTest requires it and GetDasika parses it
        /// for each row.
        /// </summary>
        private const string DasikoFieldName = "KATHGORDX";

        /// <summary>
        /// Returns false with a Greek message at the first failed check: no features, non-polygon
        /// geometry, a missing KATHGORDX column, or any row whose category text does not parse to
        /// the enum. On success, messages is empty.
        /// </summary>
        public static bool ShpTest(string filePath, out string messages, string shpEncoding = "")
        {
            var parameters = ShapefileUtil.GetParameters(filePath);

            if (parameters == null)
            {
                messages = "Το Shapefile δεν περιέχει κανένα αντικείμενο";
                return false;
            }
            if (parameters.ShpType != ShapefileUtil.ShapeGeometryTypeEnum.Polygon)
            {
                messages = "Το Shapefile δεν περίεχει πολύγωνα";
                return false;
            }
            if (!parameters.ColumnNames.Contains(DasikoFieldName))
            {
                messages = "Το Shapefile δεν περιέχει στήλη με ονομασία "+DasikoFieldName;
                return false;
            }

            var shapeFile = ShapefileUtil.NewShapeFile(filePath, shpEncoding);
            // When NewShapeFile leaves Encoding null, the caller's shpEncoding name is resolved
            // with Encoding.GetEncoding before any attribute text is read.
            if (shapeFile.Encoding == null)
            {
                shapeFile.Encoding = System.Text.Encoding.GetEncoding(shpEncoding);
            }
            messages = "";

            shapeFile = ShapefileUtil.ExecuteQueryShp(shapeFile).Item1;
            var features = ShapefileUtil.ExecuteQueryShp(shapeFile).Item2;
            // Every row is checked, so one bad category anywhere rejects the whole file.
            for (int i = 0; i < features.Tables[0].Count; i++)
            {
                DasikosXarakthrismosEnum res;
                if (!Enum.TryParse<DasikosXarakthrismosEnum>(features.Tables[0].Rows[i][DasikoFieldName].ToString(), out res))
                {
                    messages = "Το περιεχόμενο του πεδίου με τις κατηγορίες δασικού χαρακτηρισμού δεν βρίσκεται στην κατάλληλη μορφή!";
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// ana is the posted map and kyr the ratified one; kyr may be null. toler goes to noding
        /// against line geometries, and minPolygonWidth sets the width below which pieces are
        /// discarded.
        /// </summary>
        public static List<Obdevik> ComputeDasika(double toler, SharpMap.Data.Providers.ShapeFile ana, IEnumerable<Obdevik> geotems, double minPolygonWidth, SharpMap.Data.Providers.ShapeFile kyr = null)
        {
            var testGeoms = geotems.Select(x => x.Poly);
            //-------------- Πήγαινε στο Anarthsh και πάρε dasika (πολυγων, χαρακτριστικο)
            var dasikaAnarthshKyrosh = GetDasika(ana, testGeoms, IsxysEnum.Prosorini, EndiaferonEnum.None);
            // Each posted-map polygon is passed alone to NodeGeometries with these lines and
            // toler, and the first geometry it returns replaces that polygon.
            var roads = HelpingTools.ReadLineGeometry("TOPO_PROP");
            foreach (var item in dasikaAnarthshKyrosh)
            {
                var lst = new List<IGeometry>();
                lst.Add(item.Poly);
                item.Poly = Sydevex.Maps.Topology.CleanupOperations.NodeGeometries(roads, lst, toler).First();
            }

            // The union marks everything the posted map covers; the tree indexes the noded
            // polygons for envelope queries in Operation.
            var dasikaAnarthshUnion = dasikaAnarthshKyrosh.Select(x => x.Poly).Union(); ;
            var dasikaAnarthsh = GetRTree(dasikaAnarthshKyrosh);

            var resultDasika = new List<DasikoObdevik>();
            if (kyr != null)
            {
                //------------- kane intersect ta dasika kyrosh me ta dasika ths anarthshs => opoy kanoyme xrhsh ine to ana xar : dasiko kai opoy mhn exei mhn ta xrhsimopoioume
                var dasikaKyrosh = GetDasika(kyr, testGeoms, IsxysEnum.Oristiki, EndiaferonEnum.None);
                var dasikaKyroshUnion = dasikaKyrosh.Select(x => x.Poly).Union(); ;

                // Each polygon of the ratified union is cut by the posted-map entries it overlaps.
                // These pieces keep the posted map's category and IsDasiko but are relabelled
                // Oristiki. Ratified area with no posted feature underneath yields nothing here.
                var dasikaKyroshCor = ExtractPolygons(dasikaKyroshUnion).SelectMany(x => Operation(dasikaAnarthsh, x, Intersection)).ToList();
                dasikaKyroshCor.ForEach(x => { x.Isxys = IsxysEnum.Oristiki; });
                var dasikaKyroshTree = GetRTree(dasikaKyroshCor);

                //---------- Ftiakse tree gia prosorina

                List<DasikoObdevik> dasikaAnarthshUnionDiff = dasikaAnarthshKyrosh;
                STRtree<DasikoObdevik> prosorinaTree = null;
                if (dasikaKyroshUnion != null)
                {
                    // Posted-map area that the ratified map does not cover stays provisional. Each
                    // entry is wrapped in a one-item tree, so Operation returns clones of it that
                    // carry the difference, split into single polygons. Entries lying fully inside
                    // the ratified union vanish because empty results are skipped. When the
                    // ratified map matched nothing, the posted entries are used unchanged.
                    dasikaAnarthshUnionDiff = dasikaAnarthshKyrosh.SelectMany(x => Operation(GetRTree(new[] { x }), x.Poly, (poly, _) => Difference(poly, dasikaKyroshUnion))).ToList();
                }
                prosorinaTree = GetRTree(dasikaAnarthshUnionDiff);


                if (dasikaKyroshTree != null)
                {
                    // Each parcel is intersected with the definitive pieces first and then with
                    // the provisional ones; the provisional set excludes the ratified area, so the
                    // two sets cover separate areas.
                    resultDasika.AddRange(geotems.SelectMany(x => Operation(dasikaKyroshTree, x, Intersection)).ToList());
                }

                if (prosorinaTree != null)
                {
                    resultDasika.AddRange(geotems.SelectMany(x => Operation(prosorinaTree, x, Intersection)).ToList());
                }
            }
            else
            {
                resultDasika.AddRange(geotems.SelectMany(x => Operation(dasikaAnarthsh, x, Intersection)));
            }

            // Parcel area outside every posted-map feature becomes pieces with IsDasiko null, each
            // tied to its parcel; GetDeclaration reports these as excluded from the forest maps.
            // Their Isxys stays at the default, Prosorini.
            var dasikaNotAnarthsh = geotems.Select(x => new { obdevik = x, geom = x.Poly.Difference(dasikaAnarthshUnion) }).Where(x => !x.geom.IsEmpty).SelectMany(x => ExtractPolygons(x.geom).Select(xx => new { obdevik = x.obdevik, geom = xx })).Select(x => new DasikoObdevik(x.geom, null) { ParentTopo = x.obdevik }).ToList();
            resultDasika.AddRange(dasikaNotAnarthsh);

            //---------------- Filter that removes small polygons
            resultDasika = resultDasika.Where(x => !x.Poly.Buffer(-minPolygonWidth / 2).IsEmpty).ToList();


            // Codes are assigned after the sliver filter, so dropped pieces leave no gaps in the
            // numbering. The filter buffers each piece inward by half of minPolygonWidth: with a
            // width of 2, a strip 1.5 wide becomes empty and is removed, while a strip 3 wide
            // survives.
            DasikoObdevik.CalculateCodes(resultDasika);
            return resultDasika.Cast<Obdevik>().ToList();
        }

        /// <summary>
        /// Chooses the files for ComputeDasika. With no ratified file, only the posted one is used.
        /// With no posted file, a modal dialog asks whether the ratified file should serve as both,
        /// and answering No returns null. Otherwise both files are used, each with its own
        /// encoding.
        /// </summary>
        public static List<Obdevik> DasikaList(double toler, string DasikaFileKyrosh, string fEncodingKyr, string fDasikaFileAnarthsh, string fEncodingAna, IEnumerable<Obdevik> GeotemsTopoProp, double fDasikaTolerance)
        {
            List<Obdevik> resultDasika = null;

            var anarthshFile = fDasikaFileAnarthsh;
            if (string.IsNullOrEmpty(DasikaFileKyrosh))
            {
                resultDasika = ComputeDasika(toler, new SharpMap.Data.Providers.ShapeFile(fDasikaFileAnarthsh)
                {
                    Encoding = System.Text.Encoding.GetEncoding(fEncodingAna)
                }, GeotemsTopoProp, fDasikaTolerance, null);
                return resultDasika;
            }
            if (string.IsNullOrEmpty(fDasikaFileAnarthsh))
            {
                if (MessageBox.Show("Δεν βρέθηκε αρχείο Ανάρτησης. Επιθυμείτε να χρησιμοποιηθεί το αρχείο της Κύρωσης και ως Ανάρτηση;",
                "",
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Asterisk)
                == DialogResult.No)
                {
                    resultDasika = null;
                }
                else
                {
                    anarthshFile = DasikaFileKyrosh;
                    // Both roles read the ratified file with the ratified encoding.
                    resultDasika = ComputeDasika(toler, new SharpMap.Data.Providers.ShapeFile(anarthshFile)
                    {
                        Encoding = System.Text.Encoding.GetEncoding(fEncodingKyr)
                    }, GeotemsTopoProp, fDasikaTolerance, new SharpMap.Data.Providers.ShapeFile(DasikaFileKyrosh)
                    {
                        Encoding = System.Text.Encoding.GetEncoding(fEncodingKyr)
                    });
                }
            }
            else
            {
                resultDasika = ComputeDasika(toler, new SharpMap.Data.Providers.ShapeFile(anarthshFile)
                {
                    Encoding = System.Text.Encoding.GetEncoding(fEncodingAna)
                }, GeotemsTopoProp, fDasikaTolerance, new SharpMap.Data.Providers.ShapeFile(DasikaFileKyrosh)
                {
                    Encoding = System.Text.Encoding.GetEncoding(fEncodingKyr)
                });
            }

            return resultDasika;
        }

        /// <summary>
        /// Builds one sentence for each distinct (IsDasiko, Isxys) pair, in order of first
        /// appearance, listing the codes of its labeled pieces separated by commas; the sentences
        /// are joined with newlines. Each ParentObdevik is cast to DasikoObdevik, so a parent of
        /// another type throws InvalidCastException.
        /// </summary>
        public static string GetDeclaration(List<ObdevikLabeler.ObdevikWithLabel> telika)
        {
            var result = new List<string>();

            foreach (var item in telika.GroupBy(x => new { IsDasiko = ((DasikoObdevik)x.ParentObdevik).IsDasiko, Isxys = ((DasikoObdevik)x.ParentObdevik).Isxys }))
            {
                var res = string.Empty;

                var strcode = string.Join(", ", item.Select(x => x.Code));

                // A null IsDasiko yields the exclusion sentence whatever the validity. True and
                // false yield the forest and non-forest sentences, naming the ratified map for
                // Oristiki and the posted map for Prosorini. Example: pieces 12-1 and 12-2, both
                // forest and Oristiki, give one sentence listing "12-1, 12-2".
                if (item.Key.Isxys == IsxysEnum.Oristiki)
                {
                    if (item.Key.IsDasiko == null)
                    {
                        res = "Τα τμήματα " + strcode + " του παρόντος διαγράμματος εξαιρούνται των δασικών χαρτών";
                    }
                    else if (item.Key.IsDasiko.Value)
                    {
                        res = "Τα τμήματα " + strcode + " του παρόντος διαγράμματος είναι χαρακτηρισμένες δασικές εκτάσεις του κυρωμένου δασικού χάρτη με οριστική ισχύ";
                    }
                    else if (!item.Key.IsDasiko.Value)
                    {
                        res = "Τα τμήματα " + strcode + " του παρόντος διαγράμματος είναι χαρακτηρισμένες μη δασικές εκτάσεις του κυρωμένου δασικού χάρτη με οριστική ισχύ";
                    }
                }
                else if (item.Key.Isxys == IsxysEnum.Prosorini)
                {
                    if (item.Key.IsDasiko == null)
                    {
                        res = "Τα τμήματα " + strcode + " του παρόντος διαγράμματος εξαιρούνται των δασικών χαρτών";
                    }
                    else if (item.Key.IsDasiko.Value)
                    {
                        res = "Τα τμήματα " + strcode + " του παρόντος διαγράμματος είναι χαρακτηρισμένες δασικές εκτάσεις του αναρτημένου δασικού χάρτη με προσωρινή ισχύ";
                    }
                    else if (!item.Key.IsDasiko.Value)
                    {
                        res = "Τα τμήματα " + strcode + " του παρόντος διαγράμματος είναι χαρακτηρισμένες μη δασικές εκτάσεις του αναρτημένου δασικού χάρτη με προσωρινή ισχύ";
                    }
                }

                result.Add(res);
            }

            return string.Join("\n", result);
        }

        /// <summary>
        /// A parcel piece with its category, forest flag, validity and source parcel. isdasiko is
        /// normally derived from Type, but the bool? constructor sets it directly and leaves Type
        /// null; GetDasika's flag grouping and the uncovered pieces in ComputeDasika are built that
        /// way.
        /// </summary>
        public class DasikoObdevik : Obdevik
        {
            public DasikosXarakthrismosEnum? Type
            {
                get
                {
                    return type;
                }
                set
                {
                    type = value;

                    // Assigning null keeps the previous flag instead of clearing it.
                    if (type.HasValue)
                    {
                        isdasiko = Dasika.DasikosXarakthrismos.Contains(type.Value);
                    }
                }
            }

            private DasikosXarakthrismosEnum? type;
            public DasikoObdevik()
            {
                this.ObdevikType = ObdevikTypeEnum.DASIKA;
            }

            public DasikoObdevik(IGeometry geometry, DasikosXarakthrismosEnum dasikosXarakthrismos)
                : this()
            {
                this.Poly = geometry;
                this.Type = dasikosXarakthrismos;
            }

            public DasikoObdevik(IGeometry geometry, bool? isdasiko) : this()
            {
                this.Poly = geometry;
                this.isdasiko = isdasiko;
            }

            /// <summary>
            /// Starts false, so a piece built with the parameterless constructor and no Type reads
            /// as non-forest.
            /// </summary>
            private bool? isdasiko = false;
            public IsxysEnum Isxys { get; set; }
            public bool? IsDasiko { get { return this.isdasiko; } }

            /// <summary>
            /// Copies the geometry and the code list, so Operation can give each clone its own
            /// polygon without touching the indexed original. isdasiko is assigned after Type, so
            /// the copy keeps the source's flag even when Type is null.
            /// </summary>
            public object Clone()
            {
                return new DasikoObdevik()
                {
                    Codes = this.Codes.ToList(),
                    ObdevikType = ObdevikType,
                    IsOurs = this.IsOurs,
                    ToBeCreated = this.ToBeCreated,
                    Poly = (IGeometry)Poly.Copy(),
                    Type = this.Type,
                    isdasiko = this.isdasiko,
                    ParentTopo = this.ParentTopo,
                    Isxys = this.Isxys
                };
            }

            public Obdevik ParentTopo { get; set; }

            /// <summary>
            /// Numbers pieces per parent parcel, largest area first: a parent coded 12 with pieces
            /// of area 50, 30 and 5 gets 12-1, 12-2 and 12-3. Pieces whose parent is null or has an
            /// empty code share one running counter across all such groups, giving 1, 2, 3 and so
            /// on. Codes are appended to any already present.
            /// </summary>
            public static void CalculateCodes(List<DasikoObdevik> geotems)
            {
                var simasia = 0;
                foreach (var item in geotems.GroupBy(x => x.ParentTopo))
                {
                    var mydasika = item.OrderByDescending(x => x.Area).ToList();

                    for (int i = 0; i < mydasika.Count; i++)
                    {
                        var geo = mydasika[i];

                        if (string.IsNullOrEmpty(item.Key?.Code))
                        {
                            simasia++;
                            geo.Codes.Add("" + simasia);
                            continue;
                        }

                        geo.Codes.Add(item.Key.Code + "-" + (i + 1));
                    }
                }
            }

            public override string ToString()
            {
                return $"Code: {Code} | Area: {Area} | Dasiko: {IsDasiko} | Isxys: {Isxys} | Geometry: {Poly.AsText()}";
            }
        }

        /// <summary>
        /// Returns each feature of the shapefile that truly intersects any query geometry, once.
        /// The spatial index is rebuilt before the envelope queries, and the candidates are then
        /// filtered with an exact Intersects test.
        /// </summary>
        public static List<DasikoObdevik> GetDasika(SharpMap.Data.Providers.ShapeFile shapeFile, IEnumerable<IGeometry> query, IsxysEnum isxys = IsxysEnum.Prosorini, EndiaferonEnum endiaferon = EndiaferonEnum.None)
        {
            var res = new List<DasikoObdevik>();
            shapeFile.RebuildSpatialIndex();
            var ids = new List<int>();
            foreach (var geom in query)
            {
                var features = new SharpMap.Data.FeatureDataSet();
                shapeFile.ExecuteIntersectionQuery(geom.EnvelopeInternal, features);
                for (int i = 0; i < features.Tables[0].Count; i++)
                {
                    var row = (SharpMap.Data.FeatureDataRow)features.Tables[0].Rows[i];
                    // The first column serves as the feature id for de-duplication, so a feature
                    // touching several query geometries is added only once. The id is recorded
                    // even when the category then fails to parse.
                    if (row.Geometry.Intersects(geom) && !ids.Contains(Convert.ToInt32(row[0])))
                    {
                        ids.Add(Convert.ToInt32(row[0]));
                        DasikosXarakthrismosEnum myenum;
                        // a category the map doesn't know classifies nothing (its default would read as forest)
                        if (!Enum.TryParse<DasikosXarakthrismosEnum>(row[DasikoFieldName].ToString(), out myenum))
                            continue;
                        res.Add(new DasikoObdevik(row.Geometry, myenum) 
                        {
                            Isxys = isxys
                        });
                    }
                }
            }

            // Grouping merges the matched polygons with Union. Grouping by flag goes through the
            // bool? constructor and leaves Type null; grouping by category goes through the enum
            // constructor, which derives the flag again.
            if (endiaferon == EndiaferonEnum.Xarakthras)
            {
                return res.GroupBy(x => x.IsDasiko).Select(x => new DasikoObdevik(x.Select(xx => xx.Poly).Union(), x.Key)
                {
                    Isxys = isxys
                }).ToList();
            }
            else if (endiaferon == EndiaferonEnum.Xarakthrismos)
            {
                return res.GroupBy(x => x.Type.Value).Select(x => new DasikoObdevik(x.Select(xx => xx.Poly).Union(), x.Key)
                {
                    Isxys = isxys
                }).ToList();
            }

            return res;
        }

        /// <summary>
        /// Intersects the parcel's polygon with every tree entry whose envelope it meets and tags
        /// each resulting piece with that parcel as ParentTopo, the key CalculateCodes groups by.
        /// </summary>
        private static List<DasikoObdevik> Operation(STRtree<DasikoObdevik> table, Obdevik parenttopo, Func<IGeometry, IGeometry, IGeometry> func)
        {
            var res = Operation(table, parenttopo.Poly, (x, y) => x.Intersection(y));
            res.ForEach(x => x.ParentTopo = parenttopo);
            return res;
        }

        /// <summary>
        /// Envelope hits are only candidates: results that are empty or have no area, such as a
        /// shared edge, are skipped. Each polygon of a multi-part result becomes a clone of the
        /// entry, so category, flag, validity and ParentTopo carry over to every piece.
        /// </summary>
        private static List<DasikoObdevik> Operation(STRtree<DasikoObdevik> table, IGeometry input, Func<IGeometry, IGeometry, IGeometry> func)
        {
            var res = new List<DasikoObdevik>();
            foreach (var item in table.Query(input.EnvelopeInternal))
            {
                var val = func(item.Poly, input);
                if (val.IsEmpty || val.Area <= 0) continue;

                foreach (var polygon in val.ExtractPolygons())
                {
                    var copy = (DasikoObdevik)item.Clone();
                    copy.Poly = polygon;
                    res.Add(copy);
                }

            }
            return res;
        }

        /// <summary>
        /// Keeps only the top-level parts that are polygons, dropping lines, points and nested
        /// multi-geometries; null or empty input gives an empty list. A single polygon returns
        /// itself, since it counts as one geometry.
        /// </summary>
        public static List<IPolygon> ExtractPolygons(this IGeometry geometry)
        {
            var result = new List<IPolygon>();

            if (geometry != null && !geometry.IsEmpty)
            {
                for (int i = 0; i < geometry.NumGeometries; i++)
                {
                    if (geometry.GetGeometryN(i).OgcGeometryType == OgcGeometryType.Polygon)
                    {
                        result.Add((IPolygon)geometry.GetGeometryN(i));
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Indexes each piece by its polygon's envelope; empty input gives an empty tree, never
        /// null.
        /// </summary>
        private static STRtree<DasikoObdevik> GetRTree(IEnumerable<DasikoObdevik> geoms)
        {
            STRtree<DasikoObdevik> tree = new STRtree<DasikoObdevik>();
            foreach (var obdevik in geoms)
            {
                tree.Insert(obdevik.Poly.EnvelopeInternal, obdevik);
            }
            return tree;
        }

        /// <summary>
        /// Named wrappers with the two-geometry delegate shape that Operation takes.
        /// </summary>
        private static IGeometry Intersection(IGeometry x, IGeometry y)
        {
            return x.Intersection(y);
        }

        private static IGeometry Difference(IGeometry x, IGeometry y)
        {
            return x.Difference(y);
        }
    }
}
