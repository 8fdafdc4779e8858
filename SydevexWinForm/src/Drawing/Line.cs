/*
 * Plain data for a segment that ZoomablePictureBox draws: end points in picture coordinates, the
 * pen to draw with, and an optional label placed at the midpoint.
 */
namespace Sydevex.WinForm.Drawing {
    using System.Drawing;

    public class Line {
        public Line() {

        }

        public PointF StartPoint { get; set; }

        public PointF EndPoint { get; set; }

        public string Label { get; set; }

        public Pen Pen { get; set; }

    }
}
