/*
 * Saves a form's control values to a string with UIManager.GetUserSettings, then restores them
 * with SetUserSettings onto a freshly built form of the same shape. NewForm builds an identical
 * control tree on each call, so the controls named in the saved string exist on the second form.
 * The round trip covers a check box, text boxes, a drop-down list by index, an editable combo by
 * text, multi-select list indices, a user control's height and a text box nested in that user
 * control. A second test checks that an empty string changes nothing.
 */
using System.Linq;
using System.Windows.Forms;
using Sydevex.WinForm.SettingManager;
using Xunit;

namespace KtimaDGM.Tests
{
    public class UIManagerTests
    {
        // A form like frmParameters: a group box holding a check box, a text box, a tagged
        // drop-down list and a multi-select list box; and a user control holding a text box.
        private static Form NewForm()
        {
            var f = new Form { Name = "frmTest" };
            var g = new GroupBox { Name = "groupBox2" };
            g.Controls.Add(new CheckBox { Name = "chkCreate" });
            g.Controls.Add(new TextBox { Name = "txtFile" });
            // As a DropDownList its text cannot be typed, so its value travels as SelectedIndex;
            // the Tag is checked later to see that it survives the restore.
            var cmb = new ComboBox { Name = "cmbDecimalNum", DropDownStyle = ComboBoxStyle.DropDownList, Tag = "TOPO_PROP" };
            cmb.Items.AddRange(new object[] { "0", "1", "2", "3" });
            g.Controls.Add(cmb);
            // This combo has no items and the default style, so its text is free text.
            g.Controls.Add(new ComboBox { Name = "cmbLayer" });
            var lst = new ListBox { Name = "lstLayers", SelectionMode = SelectionMode.MultiSimple };
            lst.Items.AddRange(new object[] { "A", "B", "C" });
            g.Controls.Add(lst);
            f.Controls.Add(g);
            var uc = new UserControl { Name = "ucScale" };
            uc.Controls.Add(new TextBox { Name = "txtScale" });
            f.Controls.Add(uc);
            return f;
        }

        /// <summary>
        /// The search covers all descendants, which reaches controls inside the group box and the
        /// user control; [0] throws if no control has the name.
        /// </summary>
        private static T Find<T>(Form f, string name) where T : Control => (T)f.Controls.Find(name, true)[0];

        [Fact]
        public void SavedControlValuesComeBack()
        {
            string saved;
            using (var f = NewForm())
            {
                Find<CheckBox>(f, "chkCreate").Checked = true;
                Find<TextBox>(f, "txtFile").Text = "/tmp/dasika.shp";
                Find<ComboBox>(f, "cmbDecimalNum").SelectedIndex = 2;
                Find<ComboBox>(f, "cmbLayer").Text = "DASIKA";
                var lst = Find<ListBox>(f, "lstLayers");
                lst.SetSelected(0, true);
                // MultiSimple selection lets items 0 and 2 be selected together.
                lst.SetSelected(2, true);
                // The user control's own height is saved as well as the values of its children.
                Find<UserControl>(f, "ucScale").Height = 60;
                Find<TextBox>(f, "txtScale").Text = "1000";
                saved = UIManager.GetUserSettings(f, null);
            }

            using (var f = NewForm())
            {
                // Every value checked below starts at its default on this new form, so each must
                // come from the saved string.
                UIManager.SetUserSettings(f, saved);
                Assert.True(Find<CheckBox>(f, "chkCreate").Checked);
                Assert.Equal("/tmp/dasika.shp", Find<TextBox>(f, "txtFile").Text);
                var cmb = Find<ComboBox>(f, "cmbDecimalNum");
                Assert.Equal(2, cmb.SelectedIndex);
                // Restoring must leave the Tag as it was built.
                Assert.Equal("TOPO_PROP", cmb.Tag);
                Assert.Equal("DASIKA", Find<ComboBox>(f, "cmbLayer").Text);
                // SelectedIndices is cast to int so it can be compared with the expected sequence
                // 0, 2.
                Assert.Equal(new[] { 0, 2 }, Find<ListBox>(f, "lstLayers").SelectedIndices.Cast<int>());
                Assert.Equal(60, Find<UserControl>(f, "ucScale").Height);
                Assert.Equal("1000", Find<TextBox>(f, "txtScale").Text);
            }
        }

        [Fact]
        public void EmptySavedStringRestoresNothing()
        {
            using (var f = NewForm())
            {
                Find<ComboBox>(f, "cmbDecimalNum").SelectedIndex = 3;
                // Index 3 set before the call must stay, and the check box stays unchecked.
                UIManager.SetUserSettings(f, "");
                Assert.Equal(3, Find<ComboBox>(f, "cmbDecimalNum").SelectedIndex);
                Assert.False(Find<CheckBox>(f, "chkCreate").Checked);
            }
        }
    }
}
