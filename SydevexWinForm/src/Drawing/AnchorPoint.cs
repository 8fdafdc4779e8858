namespace Sydevex.WinForm.Drawing {
    /// <summary>Where a point's icon sits relative to the point (Point.AnchorDx/AnchorDy).</summary>
    public enum AnchorPoint {
        TopLeft,
        TopCenter,
        TopRight,
        MiddleLeft,
        MiddleCenter,
        MiddleRight,
        BottomLeft,
        BottomCenter,
        BottomRight
    }
}
