/*
 * Places and names the label of a survey point. A Label is bound to its Point when it is built.
 * The short constructor puts a zero-size envelope on the point. The long one puts the center on
 * the line set by the angles of a three-coordinate corner and, given obstacles and a size, tries
 * fixed compass directions until the label rectangle clears them. Text is built on demand from
 * LabelIndex and the owning point's PointNameType, so LabelIndex must be set before Text is read.
 */
using GeoAPI.Geometries;
using NetTopologySuite.Geometries;
using KtimaDGM.Classes;
using KtimaDGM.Extensions;
using System;
using System.Collections.Generic;
using System.Linq;
using Sydevex.Maps;
using Sydevex.Maps.Extensions;

namespace KtimaDGM.Geometries
{
    public class Label
    {
        private static readonly string[] Upper = { "Α", "Β", "Γ", "Δ", "Ε", "Ζ", "Η", "Θ", "Ι", "Κ", "Λ", "Μ", "Ν", "Ξ", "Ο", "Π", "Ρ", "Σ", "Τ", "Υ", "Φ", "Χ", "Ψ", "Ω" };

        private static readonly string[] Lower = { "α", "β", "γ", "δ", "ε", "ζ", "η", "θ", "ι", "κ", "λ", "μ", "ν", "ξ", "ο", "π", "ρ", "σ", "τ", "υ", "φ", "χ", "ψ", "ω" };

        /// <summary>
        /// Set by CalculateLabelCenter: true only when every tried position hit an obstacle, in
        /// which case the center falls back to the first computed position.
        /// </summary>
        public bool Collides { get; private set; }

        public int? LabelIndex { get; set; }

        public Coordinate LabelCenter { get; }
        public Envelope LabelEnvelop { get; }

        /// <summary> 
        /// The point geometry.
        /// </summary>
        private Point OriginPoint { get; }

        public string Text
        {
            get
            {
                if (!LabelIndex.HasValue)
                {
                    throw new ArgumentNullException("Label name cannot be composed as  label index is null");
                }
                return ComposeName(LabelIndex.Value);
            }
        }

        internal Label(Point origin)
        {
            OriginPoint = origin;
            LabelCenter = new Coordinate(origin);
            LabelEnvelop = new Envelope(origin);
        }

        /// <summary>
        /// Chains to the short constructor for OriginPoint, then replaces its center and envelope
        /// with the computed ones.
        /// </summary>
        internal Label(Point point, Coordinate[] sequence, DirectionEnum direction, double distance, List<IGeometry> geometries, double width, double height) : this(point)
        {
            LabelCenter = CalculateLabelCenter(sequence, direction, distance, width, height, geometries);
            LabelEnvelop = CalculateEnvelope(LabelCenter, width, height);
        }


        /// <summary>
        /// Index is zero-based, and Number names count from one, so index 0 gives the prefix
        /// followed by "1". Greek names wrap every 24 letters and append the wrap count: with
        /// Alpha, index 3 gives "Δ" and index 25 gives "Β1" (25 % 24 = 1, 25 / 24 = 1).
        /// </summary>
        private string ComposeName(int index, int skip = 0)
        {
            index = index + skip;
            string suffix;
            switch (OriginPoint.PointNameType.Type)
            {
                case ObdevikLabeler.PointNameTypeEnum.Number:
                    suffix = (index + 1).ToString();
                    break;

                case ObdevikLabeler.PointNameTypeEnum.Alpha:

                    var upIndex = index % Upper.Length;
                    suffix = index / Upper.Length == 0 ? Upper[upIndex] : Upper[upIndex] + Convert.ToString(index / Upper.Length);

                    break;
                case ObdevikLabeler.PointNameTypeEnum.alpha:
                    var lowIndex = index % Lower.Length;
                    suffix = index / Lower.Length == 0 ? Lower[lowIndex] : Lower[lowIndex] + Convert.ToString(index / Lower.Length);
                    break;
                default:
                    throw new NotImplementedException();
            }

            return OriginPoint.PointNameType.Prefix + suffix;
        }

        private Envelope CalculateEnvelope(Coordinate center, double width, double height)
        {
            return new Envelope(center.X - (width / 2.0), center.X + (width / 2.0), center.Y - (height / 2.0), center.Y + (height / 2.0));
        }

        /// <summary>
        /// sequence needs at least three coordinates; the label is offset from sequence[1], the
        /// corner vertex, not from the origin point.
        /// </summary>
        private Coordinate CalculateLabelCenter(Coordinate[] sequence, DirectionEnum direction, double distance, double width, double height, List<IGeometry> geometries = null)
        {
            var before = new Angle(sequence[0], sequence[1]);

            var after = new Angle(sequence[1], sequence[2]) + Math.PI;

            // The offset direction is half way between the bearing into the vertex and the
            // reversed bearing out of it.
            var center = after + ((before - after) / 2.0);
            // A negative distance puts the label on the opposite side of the vertex for
            // counter-clockwise sequences.
            if (direction == DirectionEnum.CCW) { distance *= -1; }
            // Sin for X and Cos for Y measure the angle from the +Y axis.
            var labelCenter = new Coordinate(sequence[1].X + Math.Sin(center.RadValue) * distance, sequence[1].Y + Math.Cos(center.RadValue) * distance);

            // Kept as the fallback center when no collision-free position is found.
            var org = new Coordinate(labelCenter);
            Collides = false;

            // if collides algorithm με 45 μοίρες γύρω από το σημείο

            if (geometries != null && width != 0 && height != 0)
            {
                var colides = true;
                var destinationAngel = 0;
                // The first position is tested first; on a hit the center moves to bearings 45, 90
                // … 315 degrees at the same distance from sequence[1], so up to eight positions
                // are tested. When 315 also hits, the step to 360 is computed but the loop ends
                // without testing it.
                while (colides && destinationAngel <= 360 * (7.0 / 8.0))
                {
                    // The candidate rectangle becomes a polygon so it can be tested with
                    // Intersects against each obstacle.
                    var labelPolygon = CalculateEnvelope(labelCenter, width, height).ToPolygon();
                    colides = geometries.Any(g => g.Intersects(labelPolygon));
                    if (colides)
                    {
                        destinationAngel += 45;
                        // Convert to Radian
                        var destinationAngelRad = destinationAngel * 0.017453292519943295;
                        var c = Math.Cos(destinationAngelRad);
                        var s = Math.Sin(destinationAngelRad);
                        // These bearings are absolute, not relative to the first direction; with
                        // the negated CCW distance each candidate lands opposite its bearing.
                        labelCenter = new Coordinate() { X = s * distance + sequence[1].X, Y = c * distance + sequence[1].Y };
                    }
                }
                // on else center Null
                if (colides)
                {
                    labelCenter = null;
                    Collides = true;
                }
            }
            // labelCenter is null only in the all-collide case, so the result is then the first
            // computed position.
            return labelCenter ?? org;
        }
    }
}
