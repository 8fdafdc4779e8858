/*
 * Fetches parcel polygons around a user geometry. The geometry's bounding box is moved with the
 * Egsa2Wgs transform, and GmlReader is queried with the code "4326". Entries flagged IsError are
 * dropped, and each remaining polygon is moved back with Wgs2Egsa and rebuilt on
 * Active.LowGeometryFactory with a label point. The distinct update dates found are written to the
 * editor.
 */
using GeoAPI.Geometries;
using System;
using System.Collections.Generic;
using System.Linq;
using Gssoft.Gscad.Geometry;
using Gssoft.Gscad.EditorInput;
using Gssoft.Gscad.ApplicationServices;
using Gssoft.Gscad.DatabaseServices;
using Gssoft.Gscad.Colors;
using NetTopologySuite.Geometries;
using NetTopologySuite.Operation;
using NetTopologySuite.CoordinateSystems;
using NetTopologySuite.CoordinateSystems.Transformations;
using GeoAPI.CoordinateSystems;
using GeoAPI.CoordinateSystems.Transformations;
using Sydevex.Maps.Extensions;

namespace KtimaDGM
{
    public static class GetKaeks
    {

        public static List<GmlReader.Result> GetKaeksMain(IGeometry geometryFromUser, double txtHeightValue)
        {
            // Only the bounding box is sent, so parcels that overlap the box but not the geometry
            // itself are returned as well.
            Envelope env_egsa = geometryFromUser.EnvelopeInternal;
            env_egsa = GeometryTransform.TransformBox(env_egsa, Sydevex.Maps.Transforms.Predefined.Egsa2Wgs.MathTransform);
            List<GmlReader.Result> result = new List<GmlReader.Result>();

            GmlReader reader = new GmlReader();
            List<GmlReader.Result> Results_4326 = reader.ReadGml(env_egsa.ToPolygon(), "4326");

            // A null reply shows a cannot-connect message box and returns an empty list. An empty
            // reply also returns an empty list, without any message.
            if (Results_4326 == null)
            {
                System.Windows.Forms.MessageBox.Show("Δεν είναι δυνατή η σύνδεση με τον διακομιστή", "",
                      System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk);
            }
            else if (Results_4326.Count() != 0)
            {
                // TxtPosition is not carried over here, because it is computed in the loop below
                // from the transformed polygon.
                Results_4326 = Results_4326.Where(x => !x.IsError).Select(x => new GmlReader.Result
                {
                    Date = x.Date,
                    Kaek = x.Kaek,
                    Polygon = (IPolygon)GeometryTransform.TransformGeometry(GeometryFactory.Default,
                    x.Polygon, Sydevex.Maps.Transforms.Predefined.Wgs2Egsa.MathTransform),
                }).ToList();

                // The distinct dates include null, but only the non-null ones are printed later.
                List<DateTime?> all_dates = Results_4326.Select(x => x.Date).Distinct().ToList();

                foreach (var geo in Results_4326)
                {
                    // InteriorPoint lies inside the polygon, so the label sits within concave
                    // parcels too. Its Z is fixed at 0.
                    GmlReader.Result result_item = new GmlReader.Result() {
                        Date = geo.Date,
                        IsError = geo.IsError,
                        Polygon = Active.LowGeometryFactory.CreatePolygon(geo.Polygon.Shell, geo.Polygon.Holes),
                        TxtPosition = new Point3d(geo.Polygon.InteriorPoint.X, geo.Polygon.InteriorPoint.Y, 0),
                        Kaek = geo.Kaek
                    };

                    result.Add(result_item);
                }

                if (Results_4326.Any(x => x.Date.HasValue))
                {
                    // Dates are formatted as d/M/yyyy without leading zeros and joined with
                    // commas.
                    Active.Editor.WriteMessage("\nΗμερομηνία(ες) τελευταίας ενημέρωσης : " + string.Join(",",
                          all_dates.Where(x => x.HasValue).Select(x => x.Value.ToString("d/M/yyyy"))));
                }
                else
                {
                    Active.Editor.WriteMessage("\nΔεν βρέθηκε ημερομηνία ενημέρωσης!");
                }
            }

            return result;
        }
    }
}
