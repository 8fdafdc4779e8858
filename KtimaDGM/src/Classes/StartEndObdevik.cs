/*
 * Holds one polygon together with its start and final code strings, its starting and ending area
 * values, and a vertices string.
 */
using GeoAPI.Geometries;
using NetTopologySuite.Geometries;

namespace KtimaDGM.Classes
{
    internal class StartEndObdevik
    {
        public Polygon Poly { get; set; }
        public string StartCodes { get; set; }
        public string FinalCodes { get; set; }
        public double StartingArea { get; set; }
        public double EndingArea { get; set; }
        public string DgmVertices { get; set; }
    }
}
