/*
 * Survey point that is also an NTS Coordinate and carries its own label, naming scheme and drawing
 * layer. A new point gets a zero-size label at itself; CreateLabel later replaces it with one
 * placed from neighbouring vertices and obstacles. The two adjacency checks compare name scheme
 * and label index to tell whether two points are consecutive in one naming run, and SetPointLayer
 * maps a type value onto a point layer.
 */
using GeoAPI.Geometries;
using NetTopologySuite.Geometries;
using KtimaDGM.Classes;
using System;
using System.Collections.Generic;
using System.Linq;

namespace KtimaDGM.Geometries
{
    public class Point : Coordinate
    {


        public Label Label { get; private set; }
        /// <summary>
        /// Type τύπος σημείου / αυξων αριθμος αρχος ονόματος
        /// </summary>
        public ObdevikLabeler.PointNameType PointNameType { get; set; }


        /// <summary>
        /// <see cref="PointLayerEnum"/>
        /// </summary>
        public PointLayerEnum PointLayer { get; set; } = PointLayerEnum.σημείο_TOPO_PROP;


        public Point()
        {
            Label = new Label(this);
        }

        /// <summary>
        /// Copies only X and Y. The copy shares the source's Label object, whose OriginPoint stays
        /// the source point, so the copy's Text follows the source's PointNameType.
        /// </summary>
        public Point(Point point)
        {
            CoordinateValue = new Coordinate(point.X, point.Y);
            PointNameType = point.PointNameType;
            PointLayer = point.PointLayer;
            Label = point.Label;
        }

        public bool IsNextInLabelPartFrom(Point x)
        {
            // Consecutive means same name type and same prefix, with this label's index exactly
            // one above x's.
            return x != null && PointNameType.Type == x.PointNameType.Type && PointNameType.Prefix == x.PointNameType.Prefix
                && Label.LabelIndex == x.Label.LabelIndex + 1;
        }



        internal bool PreviousInLabelPartFrom(Point x)
        {
            // Mirror of IsNextInLabelPartFrom: here this label's index must be exactly one below
            // x's.
            return x != null && PointNameType.Type == x.PointNameType.Type && PointNameType.Prefix == x.PointNameType.Prefix
                 && Label.LabelIndex == x.Label.LabelIndex - 1;
        }



        /// <param name="distance">Distance for the label from point.</param>
        /// <param name="sequence">Sequence of the point.</param>
        /// <param name="direction">Sequence direction <see cref="IDGeometry.GetDirection"/></param>
        /// <param name="geometries">used to avoid collision</param>
        public void CreateLabel(Coordinate[] sequence, DirectionEnum direction, double distance, List<IGeometry> geometries = null, double width = 0d, double height = 0d)
        {
            // The new Label starts with LabelIndex unset, so an index held by the previous label
            // must be set again before Text is read. Leaving width or height at zero skips the
            // collision search.
            Label = new Label(this, sequence, direction, distance, geometries, width, height);
        }

        public void SetPointLayer(Obdevik.ObdevikTypeEnum type)
        {
            if (type == Obdevik.ObdevikTypeEnum.TOPO_PROP_NEW || type == Obdevik.ObdevikTypeEnum.TOPO_PROP)
            {
                PointLayer = PointLayerEnum.σημείο_TOPO_PROP;
            }
            else if (type == Obdevik.ObdevikTypeEnum.AREA_A || type == Obdevik.ObdevikTypeEnum.AREA_D)
            {
                PointLayer = PointLayerEnum.σημείο_τομής;
            }
            else if (type == Obdevik.ObdevikTypeEnum.DGM_PROP_FINAL)
            {
                PointLayer = PointLayerEnum.σημείο_DGM_PROP_FINAL;
            }

            else if (type == Obdevik.ObdevikTypeEnum.PST_KAEK)
            {
                PointLayer = PointLayerEnum.σημείο_PST_KAEK;
            }
            else if (type == Obdevik.ObdevikTypeEnum.BLD)
            {
                PointLayer = PointLayerEnum.σημείο_BLD;
            }
            else
            {
                // DASIKA has its own layer; every type not matched above falls to σημείο_Rest.
                PointLayer = type == Obdevik.ObdevikTypeEnum.DASIKA ? PointLayerEnum.σημείο_DASIKA : PointLayerEnum.σημείο_Rest;
            }
        }
    }
}
