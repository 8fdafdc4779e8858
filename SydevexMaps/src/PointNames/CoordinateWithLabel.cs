/*
 * Gives a coordinate a text label and a rectangular footprint for placing that label on a map. The
 * label's width is measured once, at construction, with a shared 10-point Arial font. The
 * footprint is a box centred on LabelCenter whose size follows Height. Setting either LabelCenter
 * or Height rebuilds the box, and the box stays null until a center is set.
 */
using GeoAPI.Geometries;
using NetTopologySuite.Geometries;
using Sydevex.Maps.Extensions;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;

namespace Sydevex.Maps.PointNames
{
    public class CoordinateWithLabel : Coordinate
    {
        static Font Font = new Font("Arial", 10, GraphicsUnit.Point);
        /// <summary>
        /// A one-pixel bitmap's graphics, used only to measure text and shared by every instance.
        /// </summary>
        static Graphics g = Graphics.FromImage(new Bitmap(1, 1));
        /// <summary>
        /// Text width in the measuring font's units, before it is scaled to Height.
        /// </summary>
        private double width;
        private double height;
        private Envelope envelope;
        private IPolygon polygon;
        private Coordinate labelcenter;

        public CoordinateWithLabel(Coordinate coordinate, PointNameType pointNameType)
            : this(coordinate, pointNameType.ComposeName(), pointNameType) { }
         


        /// <summary>
        /// Index is read from the point-name type here, so a caller that advances the type's
        /// counter must do so after this constructor. Width is measured before Calculate runs, and
        /// Calculate yields no envelope yet because LabelCenter is still null.
        /// </summary>
        public CoordinateWithLabel(Coordinate coordinate, string label, PointNameType pointNameType) : base(coordinate)
        {
            this.PointNameType = pointNameType;
            Label = label;
            Index = pointNameType.GetCurrentIndex();
            width = g.MeasureString(Label, Font).Width;
            Calculate();
        }

        /// <summary>
        /// This hides Object.Equals rather than overriding it, so only calls made through a
        /// CoordinateWithLabel reference compare the label as well as the position.
        /// </summary>
        public new bool Equals(object obj)
        {
            return obj is CoordinateWithLabel label &&
                   base.Equals(obj) &&
                   label.Label == Label;
        }

        /// <summary>
        /// Combines the coordinate's hash with the label's hash, so an equal position and label
        /// give an equal hash through this method.
        /// </summary>
        public new int GetHashCode()
        {
            int hashCode = 1249406046;
            hashCode = hashCode * -1521134295 + base.GetHashCode();
            hashCode = hashCode * -1521134295 + EqualityComparer<string>.Default.GetHashCode(Label);
            return hashCode;
        }

        internal int Index { get; private set; }
        public string Label { get; private set; }
        public PointNameType PointNameType { get; set; }

        public Coordinate LabelCenter
        {
            get => labelcenter;
            internal set
            {
                labelcenter = value;
                Calculate();
            }
        }
        public double Width
        {
            get
            {
                // Scales the measured width by the ratio of Height to the font height. For a
                // measured width of 60, a font height of 16 and Height 2, Width is 60 * 2 / 16 =
                // 7.5.
                return width * Height / Font.Height;
            }
        }
        public double Height
        {
            get => height;
            internal set
            {
                height = value;
                Calculate();
            }
        }
        public Envelope EnvelopeInternal
        {
            get => envelope;
        }

        public IGeometry Envelope
        {
            get => polygon;
        }
        /// <summary>
        /// Stays null until CalculateLabelCenters processes this coordinate, and is true only when
        /// no free position was found.
        /// </summary>
        public bool? Collides { get; internal set; }
        public string TextStyle { get => PointNameType.TextStyle; }

        public string Layer { get => PointNameType.Layer; }

        /// <summary>
        /// Builds an axis-aligned box Width wide and Height tall, centred on LabelCenter, plus its
        /// polygon for intersection tests. For example, center (10, 5) with Width 4 and Height 2
        /// gives X from 8 to 12 and Y from 4 to 6.
        /// </summary>
        private void Calculate()
        {
            envelope = (LabelCenter is null) ? null :
            new Envelope(LabelCenter.X - Width / 2,
                                  LabelCenter.X + Width / 2,
                                  LabelCenter.Y - Height / 2,
                                  LabelCenter.Y + Height / 2);
            polygon = (LabelCenter is null) ? null : envelope.ToPolygon();
        }
    }
}
