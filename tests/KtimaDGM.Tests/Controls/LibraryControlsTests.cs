/*
 * Tests three library controls on real WinForms forms: ProfilerChart's profile plotting and mouse
 * position reporting, ZoomablePictureBox's scaling of a small image to its box, and
 * LanguageResourceManager's texts for a chosen culture. Each test builds its own form inside a
 * using block, so the window is disposed even when an assertion fails. Mouse and click input goes
 * through Raise, which calls Control's protected handlers by reflection instead of sending window
 * messages, so no user is needed.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using NetTopologySuite.Geometries;
using Sydevex.Maps.Controls;
using Sydevex.WinForm.Controls;
using Sydevex.WinForm.LanguageManager;
using Xunit;

namespace KtimaDGM.Tests.Controls
{
    /// <summary>The libraries' public controls on a form: ProfilerChart (SydevexMaps), ZoomablePictureBox and LanguageResourceManager (SydevexWinForm).</summary>
    public class LibraryControlsTests
    {
        /// <summary>
        /// Looks up the non-public instance method of Control whose one parameter is exactly the
        /// runtime type of e. A MouseEventArgs picks OnMouseMove(MouseEventArgs) and
        /// EventArgs.Empty picks OnClick(EventArgs). If no such overload exists, GetMethod returns
        /// null and the Invoke call throws.
        /// </summary>
        static void Raise(Control control, string method, EventArgs e) =>
            typeof(Control).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic, null, new[] { e.GetType() }, null).Invoke(control, new object[] { e });

        [Fact]
        public void ProfilerChartShowsTheProfileAndReportsThePointUnderTheMouse()
        {
            using (var form = new Form { ClientSize = new Size(500, 300) })
            {
                var chart = new ProfilerChart { Dock = DockStyle.Fill };
                // The test adds the chart area itself and later reads its X axis to turn a
                // distance along the profile into a pixel column.
                chart.ChartAreas.Add(new ChartArea("ChartArea1"));
                form.Controls.Add(chart);
                form.Show();
                // The expected X values are cumulative 2D lengths: 0 at the start, 100 at (100,0),
                // then 100 more to (100,100), giving 200. The Y values are the Z heights 100, 120
                // and 80.
                chart.SetLineString3d(new LineString(new Coordinate[] { new CoordinateZ(0, 0, 100), new CoordinateZ(100, 0, 120), new CoordinateZ(100, 100, 80) }));

                var profile = chart.Series[0].Points;
                Assert.Equal(new[] { 0.0, 100, 200 }, profile.Select(p => p.XValue));
                Assert.Equal(new[] { 100.0, 120, 80 }, profile.Select(p => p.YValues[0]));

                Coordinate reported = null;
                chart.PositionUpdate += (sender, c) => reported = c;
                // A distance of 150 lies halfway along the second segment, from (100,0,120) to
                // (100,100,80). The point reported there should be near (100,50).
                int pixel = (int)chart.ChartAreas[0].AxisX.ValueToPixelPosition(150);
                Raise(chart, "OnMouseMove", new MouseEventArgs(MouseButtons.None, 0, pixel, 100, 0));
                // Before the click, a move reports nothing. The click is what makes the next move
                // at the same pixel fire PositionUpdate.
                Assert.Null(reported);
                Raise(chart, "OnClick", EventArgs.Empty);
                Raise(chart, "OnMouseMove", new MouseEventArgs(MouseButtons.None, 0, pixel, 100, 0));

                // Y is only required to be within 48..52 because the pixel is truncated to an int.
                // Z must still follow the segment: it drops 40 over 100 units of Y, so Z = 120 -
                // 0.4*Y, and Y = 50 gives 100.
                Assert.Equal(100, reported.X, 9);
                Assert.InRange(reported.Y, 48, 52);
                Assert.Equal(120 - 0.4 * reported.Y, reported.Z, 6);
                // The second series holds exactly one marker point, and its label begins with L=.
                Assert.StartsWith("L=", chart.Series[1].Points.Single().Label);
            }
        }

        [Fact]
        public void ProfilerChartIgnoresTheMouseUntilALineIsSet()
        {
            using (var form = new Form { ClientSize = new Size(500, 300) })
            {
                var chart = new ProfilerChart { Dock = DockStyle.Fill };
                chart.ChartAreas.Add(new ChartArea("ChartArea1"));
                chart.ChartAreas[0].AxisX.Minimum = 0; // a range of the user's own
                chart.ChartAreas[0].AxisX.Maximum = 100;
                form.Controls.Add(chart);
                form.Show();

                // With no line set, a click and a move create no series at all, even though the
                // pixel is inside the user's 0..100 range. ShowCurrentPosition is still expected
                // to be true afterwards.
                Raise(chart, "OnClick", EventArgs.Empty);
                Raise(chart, "OnMouseMove", new MouseEventArgs(MouseButtons.None, 0, 250, 100, 0));
                Assert.True(chart.ShowCurrentPosition);
                Assert.Empty(chart.Series);
            }
        }

        [Fact]
        public void ZoomablePictureBoxDrawsASmallPictureOverTheWholeBox()
        {
            using (var picture = new Bitmap(200, 150))
            using (var form = new Form { ClientSize = new Size(400, 300) })
            {
                using (var g = Graphics.FromImage(picture))
                {
                    // The left half is red and the right half is blue, so the two colours show
                    // where the scaled image lands in the box.
                    g.FillRectangle(Brushes.Red, 0, 0, 100, 150);
                    g.FillRectangle(Brushes.Blue, 100, 0, 100, 150);
                }
                // A 200x150 image in a 400x300 box has a ratio of 2 on both axes, so the expected
                // Zoom is 2 and the image fills the whole box.
                var box = new ZoomablePictureBox { Size = new Size(400, 300) };
                form.Controls.Add(box);
                box.Image = picture;

                using (var shown = new Bitmap(400, 300))
                {
                    box.DrawToBitmap(shown, new Rectangle(0, 0, 400, 300));
                    Assert.Equal(2f, box.ZoomInfo.Zoom);
                    // Box pixel (100,250) maps back to image pixel (50,125), in the red half. Box
                    // pixel (300,250) maps to (150,125), in the blue half.
                    Assert.Equal(Color.Red.ToArgb(), shown.GetPixel(100, 250).ToArgb());
                    Assert.Equal(Color.Blue.ToArgb(), shown.GetPixel(300, 250).ToArgb());
                }
            }
        }

        [Fact]
        public void LanguageResourceManagerSetsTheTextsOfTheGivenCulture()
        {
            using (var form = new Form { Name = "frmMain" })
            {
                // The texts are looked up by control Name. The button is nested inside the group,
                // so the test also covers child controls, not just the form's direct children.
                var group = new GroupBox { Name = "grpOptions" };
                group.Controls.Add(new Button { Name = "btnOk" });
                form.Controls.Add(group);

                // The resource base name is resolved in this test assembly. The same form is
                // filled a second time with en-US to show that the new culture replaces the el-GR
                // texts.
                new LanguageResourceManager("KtimaDGM.Tests.Controls.Texts", Assembly.GetExecutingAssembly(), new CultureInfo("el-GR")).SetFormText(form);
                Assert.Equal(new[] { "Κύρια", "Επιλογές", "Εντάξει" }, new Control[] { form, group, group.Controls[0] }.Select(c => c.Text));

                new LanguageResourceManager("KtimaDGM.Tests.Controls.Texts", Assembly.GetExecutingAssembly(), new CultureInfo("en-US")).SetFormText(form);
                Assert.Equal(new[] { "Main", "Options", "OK" }, new Control[] { form, group, group.Controls[0] }.Select(c => c.Text));
            }
        }
    }
}
