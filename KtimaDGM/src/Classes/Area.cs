/*
 * Splits old parcels by new parcels into intersection pieces and classifies each piece by
 * ownership. ComputeAreas nodes both polygon sets against each other, writes the noded shapes back
 * into the caller's Obdevik objects, then intersects every old/new pair. Each polygonal part
 * becomes an Area whose AreaType follows from the two ownership flags and the codes. Pieces that
 * are not TypeNone are named and returned.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GeoAPI;
using GeoAPI.Geometries;
using Sydevex.Maps.Topology;
using KtimaDGM.UI;
using NetTopologySuite.Geometries;
using static KtimaDGM.Classes.Area;

namespace KtimaDGM.Classes
{
    /// <summary>
    /// Class for converting the intersected polygons to Area type.
    /// </summary>
    public class Area
    {
        #region Properties

        public Polygon Polygon { get; set; }
        public string CodePst { get; set; }
        public List<string> CodesNew { get; set; }
        /// <summary>
        /// Joins the new codes with slashes, e.g. ["12", "15"] gives "12/15".
        /// </summary>
        public string CodeNew { get => string.Join("/", CodesNew); }
        public bool IsOursPst { get; set; }
        public bool IsOursNew { get; set; }
        public string Name { get; set; }
        public double PolyArea { get => this.Polygon.Area; }
        /// <summary>
        /// Parsed case-insensitively from frmAreasPanel.checkedArea whenever an Area is
        /// constructed. ComputeAreas uses it to decide whether a TypeAny piece is named as A or D.
        /// </summary>
        public AreaTypeEnum Any = (AreaTypeEnum)Enum.Parse(typeof(AreaTypeEnum), frmAreasPanel.checkedArea, true);

        /// <summary>
        /// returns the type of the area. 
        /// Areas can either be type A, type D, type Any or type NONE.
        /// </summary>
        public AreaTypeEnum AreaType 
        { 
            get
            {
                // When both sides are ours and the old code is still among the new codes, the
                // result is TypeNone, e.g. CodePst "7" with CodesNew ["7","9"]. When both are ours
                // but the old code is gone, it is TypeAny. Only the old side ours gives TypeA, and
                // only the new side ours gives TypeD.
                if (IsOursNew && IsOursPst && this.CodesNew.Contains(CodePst))
                    return AreaTypeEnum.TypeNone;
                else if (IsOursNew && IsOursPst && !this.CodesNew.Contains(CodePst))
                    return AreaTypeEnum.TypeAny;
                else if (IsOursPst && !IsOursNew)
                    return AreaTypeEnum.TypeA;
                else if (!IsOursPst && IsOursNew)
                    return AreaTypeEnum.TypeD;
                else
                    return AreaTypeEnum.TypeNone;
            } 
        }
        #endregion

        /// <summary>
        /// This static method takes the old and the new polygons as arguments and creates a list of the areas of their intersections.
        /// </summary>
        /// <param name="pst">The old polygons</param>
        /// <param name="dgmpropfinal">The new polygons</param>
        /// <param name="toler">Tolerance used for noding the geometries</param>
        /// <returns></returns>
        public static List<Area> ComputeAreas(List<Obdevik> pst, List<Obdevik> dgmpropfinal, double toler)
        {

            var Polys1 = pst.Select(x => x.Poly).ToList();
            var Polys2 = dgmpropfinal.Select(x => x.Poly).ToList();

            // Each set is noded against the other with half the tolerance, and zero-length
            // segments are removed from the first result only.
            var NodedPolyList1 = CleanupOperations.NodeGeometries(Polys1, Polys2, toler / 2);
            NodedPolyList1 = CleanupOperations.DeleteZeroLengthSegments(NodedPolyList1);

            var NodedPolyList2 = CleanupOperations.NodeGeometries(Polys2, Polys1, toler / 2);

            // The results are written back by index into the caller's objects, so each noded list
            // must hold one polygon per input, in input order.
            for (int i = 0; i < pst.Count; i++)
            {
                pst[i].Poly = NodedPolyList2[i];
            }

            for (int i = 0; i < dgmpropfinal.Count; i++)
            {
                dgmpropfinal[i].Poly = NodedPolyList1[i];
            }


            List<Area> list = new List<Area>();

            // These counters run across all pairs, so names are numbered in iteration order, e.g.
            // the third TypeA piece found is named ΤΜΗΜΑ Α3.
            int iA = 0;
            int iD = 0;

            foreach (var itemPst in pst)
            {
                foreach (var itemDgm in dgmpropfinal)
                {
                    IGeometry intersection = itemPst.Poly.Intersection(itemDgm.Poly);
                    for (int j = 0; j < intersection.NumGeometries; j++)
                    {
                        // Pieces where the boundaries only touch come out as lines or points;
                        // these and zero-area polygons are skipped.
                        if (intersection.GetGeometryN(j).OgcGeometryType != OgcGeometryType.Polygon || intersection.GetGeometryN(j).Area == 0) continue;
                        Area a = new Area() { Polygon = (Polygon)intersection.GetGeometryN(j), CodesNew = itemDgm.Codes, CodePst = itemPst.Code, IsOursNew = itemDgm.IsOurs, IsOursPst = itemPst.IsOurs, };
                        if (a.AreaType != AreaTypeEnum.TypeNone)
                        { 
                            // A TypeAny piece whose Any is neither TypeA nor TypeD gets no Name
                            // but is still added.
                            if (a.AreaType == AreaTypeEnum.TypeA || (a.AreaType == AreaTypeEnum.TypeAny && a.Any == AreaTypeEnum.TypeA))
                            {
                                iA++;
                                a.Name = string.Format("ΤΜΗΜΑ Α{0}", iA);
                            }
                            else if (a.AreaType == AreaTypeEnum.TypeD || (a.AreaType == AreaTypeEnum.TypeAny && a.Any == AreaTypeEnum.TypeD))
                            {
                                iD++;
                                a.Name = string.Format("ΤΜΗΜΑ Δ{0}", iD);
                            }
                            list.Add(a);
                        }
                    }
                }
            }

            return list;
        }

        public enum AreaTypeEnum
        {
            TypeNone,
            TypeA,
            TypeD,
            TypeAny
        }
    }
}
