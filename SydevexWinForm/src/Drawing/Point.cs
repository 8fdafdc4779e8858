/*
 * Describes a marker at picture coordinates: its position, an icon, an optional name, a lock flag
 * and an anchor that decides which part of the icon sits on the position. ZoomablePictureBox draws
 * the icon shifted by AnchorDx and AnchorDy, and while dragging it writes new coordinates straight
 * into the PointF field.
 */
namespace Sydevex.WinForm.Drawing {
    using System.Drawing;

    public class Point {
        /// <summary>
        /// This is a public field rather than a property, so a caller can set PointF.X in place; X
        /// and Y read and write the same storage.
        /// </summary>
        public PointF PointF;
        public string Name { get; set; }
        public Icon Icon { get; set; }

        public AnchorPoint AnchorPoint { get; private set; }

        public float X {
            get {
                return PointF.X;
            }
            set {
                this.PointF.X = value;
            }
        }

        public float Y {
            get {
                return PointF.Y;
            }
            set {
                this.PointF.Y = value;
            }
        }

        public Point(float x, float y, Icon icon, AnchorPoint anchorPoint) {
            this.PointF = new PointF(x, y);
            this.Icon = icon;
            this.AnchorPoint = anchorPoint;
        }

        public bool IsLocked { get; set; }

        /// <summary>
        /// Horizontal icon offset in view pixels. For a 32-pixel-wide icon, Center gives -16 and
        /// Right gives -32, so the icon's middle or right edge lands on the point. Left and any
        /// unlisted value give 0.
        /// </summary>
        internal int AnchorDx {
            get {
                switch (this.AnchorPoint) {
                    case AnchorPoint.BottomCenter:
                    case AnchorPoint.MiddleCenter:
                    case AnchorPoint.TopCenter:
                        return -this.Icon.Width / 2;
                    case AnchorPoint.BottomLeft:
                    case AnchorPoint.MiddleLeft:
                    case AnchorPoint.TopLeft:
                        return 0;
                    case AnchorPoint.BottomRight:
                    case AnchorPoint.MiddleRight:
                    case AnchorPoint.TopRight:
                        return -this.Icon.Width;
                    default:
                        return 0;
                }
            }
        }

        /// <summary>
        /// Vertical offset: a 32-pixel-high icon gets -16 for Middle and -32 for Bottom, so its
        /// middle or bottom edge lands on the point; Top and any unlisted value give 0.
        /// </summary>
        internal int AnchorDy {
            get {
                switch (this.AnchorPoint) {
                    case AnchorPoint.MiddleLeft:
                    case AnchorPoint.MiddleCenter:
                    case AnchorPoint.MiddleRight:
                        return -this.Icon.Height / 2;
                    case AnchorPoint.BottomLeft:
                    case AnchorPoint.BottomCenter:
                    case AnchorPoint.BottomRight:
                        return -this.Icon.Height;
                    case AnchorPoint.TopLeft:
                    case AnchorPoint.TopCenter:
                    case AnchorPoint.TopRight:
                        return 0;
                    default:
                        return 0;
                }
            }
        }
    }
}
