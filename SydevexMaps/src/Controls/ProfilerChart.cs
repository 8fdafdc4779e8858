/*
 * A Windows Forms chart that plots the profile of a 3D line string and, while tracking is on,
 * marks the point under the mouse. SetLineString3d must run first: it stores the line, takes the
 * first line string from GetProfile as Profile, builds a LengthLocationMap over the 3D line and
 * rebuilds the series through CreateDiagram. A click toggles tracking. On each mouse move inside
 * the X range, the X value under the cursor is used as a length along the 3D line. The
 * interpolated coordinate's Z becomes the single labelled marker, and the coordinate is passed to
 * PositionUpdate subscribers.
 */
using GeoAPI.Geometries;
using NetTopologySuite.Geometries;
using Sydevex.Maps.Extensions;
using NetTopologySuite.LinearReferencing;
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;

namespace Sydevex.Maps.Controls
{
    public class ProfilerChart : Chart
    {
        const string LABEL_FORMAT = "F2";
        /// <summary>
        /// Created by CreateDiagram and holds at most one point, because MouseMove clears it before
        /// adding the current one.
        /// </summary>
        protected Series higlightSeries;
        /// <summary>
        /// Stays null until SetLineString3d runs, and MouseMove does nothing while it is null.
        /// </summary>
        protected LengthLocationMap lengthLocationMap;
        protected ILineString lineString3d;
        /// <summary>
        /// Flipped by every click on the chart.
        /// </summary>
        public bool ShowCurrentPosition { get; set; }
        /// <summary>
        /// The first line string returned by GetProfile for the current 3D line, or null if it
        /// returns none.
        /// </summary>
        public ILineString Profile { get; internal set; }
        /// <summary>
        /// Used only for the hover label text; the axis labels and the highlight series use the
        /// LABEL_FORMAT constant.
        /// </summary>
        public string LabelFormat { get; set; } = LABEL_FORMAT;
        public ProfilerChart() : base()
        {
            this.MouseMove += ProfilerChart_MouseMove;
            this.Click += ProfilerChart_Click;
        }

        public delegate void OnPositionUpdate(object sender, Coordinate coordinate);
        /// <summary>
        /// Raised with the 3D coordinate after every tracked mouse move whose X value lies within
        /// the axis range.
        /// </summary>
        public event OnPositionUpdate PositionUpdate;

        private void ProfilerChart_Click(object sender, EventArgs e)
        {
            ShowCurrentPosition = !ShowCurrentPosition;
        }
        private void ProfilerChart_MouseMove(object sender, MouseEventArgs e)
        {
            if (ShowCurrentPosition && lengthLocationMap != null)
            {
                // Reads the first chart area, while CreateDiagram configures the area named
                // ChartArea1.
                ChartArea chartArea = this.ChartAreas[0];
                Axis x = chartArea.AxisX;
                Axis y = chartArea.AxisY;

                double currentValueX = x.PixelPositionToValue(e.X);

                // Positions over the margins fall outside the axis range, so nothing changes and
                // the previous marker stays in place.
                if (currentValueX >= x.Minimum && currentValueX <= x.Maximum)
                {
                    // The length is mapped to a location on the line, and the coordinate there is
                    // interpolated along its segment. For example, at length 25 on a line from
                    // (0,0,10) to (100,0,20), Z is 12.5.
                    Coordinate c = lengthLocationMap.GetLocation(currentValueX).GetCoordinate(lineString3d);
                    Double currentValueY = c.Z;
                    
                    // Only one marker is shown at a time.
                    higlightSeries.Points.Clear();
                    var point = new DataPoint(currentValueX, currentValueY);
                    point.Label = $"L={currentValueX.ToString(LabelFormat)}, H={currentValueY.ToString(LabelFormat)}";
                    higlightSeries.Points.Add(point);

                    if (PositionUpdate != null)
                        PositionUpdate(this, c);
                    this.Invalidate();                    
                }
            }
        }

        /// <summary>
        /// The fields must be set before CreateDiagram, because MouseMove relies on lineString3d
        /// and lengthLocationMap matching the plotted profile.
        /// </summary>
        public void SetLineString3d(ILineString LineString3d)
        {
            lineString3d = LineString3d;
            Profile = LineString3d.GetProfile().FirstOrDefault();
            lengthLocationMap = new LengthLocationMap(lineString3d);
            CreateDiagram(Profile);
        }
        private void CreateDiagram(ILineString lineString)
        {
            // Removing every series keeps profile and highlight series from stacking up when a new
            // line is set.
            this.Series.Clear();
            var AreaName = "ChartArea1";
            var series = new Series
            {
                Name = "LineString Profile",
                Color = Color.Green,
                IsVisibleInLegend = false,
                IsXValueIndexed = false,
                ChartType = SeriesChartType.Line
            };
            this.Series.Add(series);

            foreach (var item in lineString.Coordinates)
            {
                // Because IsXValueIndexed is false, points are placed by their X value rather than
                // by their index in the series.
                series.Points.AddXY(item.X, item.Y);
            }

            this.ChartAreas[AreaName].AxisX.MajorGrid.Enabled = false;
            this.ChartAreas[AreaName].AxisX.IntervalType = DateTimeIntervalType.Number;
            // An interval of 0 lets the chart pick the axis interval automatically.
            this.ChartAreas[AreaName].AxisX.Interval = 0;
            this.ChartAreas[AreaName].AxisX.LabelStyle.Format = LABEL_FORMAT;
        
            // The Y axis fits the range of the plotted values instead of being forced to start at
            // 0.
            this.ChartAreas[AreaName].AxisY.IsStartedFromZero = false;
            this.ChartAreas[AreaName].AxisY.MajorGrid.Enabled = false;
            this.ChartAreas[AreaName].AxisY.IntervalType = DateTimeIntervalType.Number;
            this.ChartAreas[AreaName].AxisY.Interval = 0;
            this.ChartAreas[AreaName].AxisY.LabelStyle.Format = LABEL_FORMAT;

            // The highlight series starts empty and is filled by MouseMove.
            higlightSeries = new Series
            {
                Name = "Hightlight",
                Color = Color.Red,
                IsVisibleInLegend = false,
                IsXValueIndexed = false,
                ChartType = SeriesChartType.Point,
                IsValueShownAsLabel = true,
                LabelFormat = LABEL_FORMAT,
                LabelBackColor = Color.White
            };
            this.Series.Add(higlightSeries);
            this.Invalidate();
        }
    }
}
