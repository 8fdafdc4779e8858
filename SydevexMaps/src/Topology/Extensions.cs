/*
 * Rebuilds the polygons of a geometry from its cleaned line work and drops thin slivers and pieces
 * lying outside the input; null input returns null. The topology's Dangles go to errors. Each kept
 * polygon takes UserData from the input polygon containing it, and the merged result takes the
 * input's UserData.
 */
using Sydevex.Maps.Extensions;
using GeoAPI.Geometries;
using NetTopologySuite.Geometries;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Sydevex.Maps.Topology
{
    public static class Extensions
    {
        public static IGeometry CleanupPolygonGeometry(this IGeometry geometry, double toler, out IGeometry errors)
        {
            var _errors = new List<IGeometry>();

            if (geometry == null)
            {
                errors = _errors.Union();
                return null;
            }

            List<IPolygon> good = new List<IPolygon>();

            var pols = geometry.Explode(OgcGeometryType.Polygon);

            var pt = new PolygonTopology(geometry.GetLineStrings().CleanUp(toler, toler), new List<IPoint>());
            var goodPolys = pt.ValidPolygons?.ToList();

            if (goodPolys?.Any() ?? false)
            {
                _errors.AddRange(pt.Dangles);
                // E.g. with toler 0.01, a 10×0.01 sliver has Area/Length ≈ 0.005 and shrinks to
                // nothing, so it is dropped.
                var areas = goodPolys.Where(x => x.Area / x.Length > 100d * toler || !x.Buffer(-toler).IsEmpty).Where(x => geometry.Contains(x.InteriorPoint));
                good.AddRange(areas);

                good.ForEach(x => x.UserData = pols.FirstOrDefault(xx => xx.Contains(x.InteriorPoint))?.UserData);
            }

            errors = _errors.Union();
            var result = good.Union();
            if (result != null) result.UserData = geometry.UserData;
            return result;
        }
    }
}
