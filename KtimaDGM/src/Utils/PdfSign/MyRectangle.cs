using System;
using System.Drawing;

namespace Utils.PdfSign
{
    /// <summary>
    /// A rectangle drawn on a rendered page, in page units with y growing downwards (image coordinates).
    /// </summary>
    public class MyRectangle
    {
        public PointF Start { get; set; }
        public PointF End { get; set; }

        public MyRectangle(PointF start, PointF end)
        {
            Start = start;
            End = end;
        }

        public PointF BottomLeft => new PointF(Math.Min(Start.X, End.X), Math.Max(Start.Y, End.Y));

        public RectangleF GetBorderRectangleF() =>
            RectangleF.FromLTRB(Math.Min(Start.X, End.X), Math.Min(Start.Y, End.Y), Math.Max(Start.X, End.X), Math.Max(Start.Y, End.Y));
    }
}
