/*
 * Looks up localized strings for a chosen culture and writes them into a Windows Forms form, using
 * each control's Name as the key. LanguageResourceManager fixes the culture and turns lookup
 * failures into empty strings. SetFormText hands the form to WinFormTextSetter, which walks every
 * control and passes menus and grids to their own item and column handling.
 */
namespace Sydevex.WinForm.LanguageManager {
    using System;
    using System.Linq;
    using System.Globalization;
    using System.Reflection;
    using System.Resources;
    using System.Windows.Forms;
    using System.Collections.Generic;

    public class LanguageResourceManager : ResourceManager {
        private CultureInfo _culture;

        public CultureInfo Culture {
            get {
                return _culture;
            }
            set {
                // Null falls back to the current culture, so Culture is never null.
                _culture = value ?? CultureInfo.CurrentCulture;
            }
        }

        public LanguageResourceManager(string resourceFile, Assembly executingAssembly, CultureInfo culture) : base(resourceFile, executingAssembly) {
            this.Culture = culture ?? CultureInfo.CurrentCulture;
            // Keys are matched case-insensitively, so a control named okButton matches an entry
            // OKBUTTON.
            this.IgnoreCase = true;
        }

        /// <summary>
        /// Always looks up in Culture, not the thread's UI culture, and any lookup exception
        /// becomes an empty string.
        /// </summary>
        public override string GetString(string entryName) {
            try {
                return base.GetString(entryName, this.Culture);
            }
            catch {
                return string.Empty;
            }
        }

        public void SetFormText(Form form) {
            WinFormTextSetter.SetText(form, this);
        }

        /// <summary>
        /// Returns true only when the method carries a LanguageAttribute whose NameCode equals
        /// Culture.Name exactly and case-sensitively; en-US does not match en.
        /// </summary>
        public bool MethodSupportsLanguage(MethodInfo method) {
            var attr = (LanguageAttribute) Attribute.GetCustomAttribute(method, typeof (LanguageAttribute));
            if (attr == null) {
                return false;
            }

            return attr.NameCode.Equals(this.Culture.Name);
        }
    }

    internal static class WinFormTextSetter {
        internal static void SetText(Form form, LanguageResourceManager rm) {
            // The form itself is included, so its title is looked up under the form's Name;
            // unnamed controls are skipped.
            var controls = GetAllControls(form).Where(c => !string.IsNullOrEmpty(c.Name));
            foreach (var control in controls) {
                // Text boxes are left alone so their contents are not replaced.
                if (control is TextBoxBase) {
                    continue;
                }

                // A menu strip's own Text is not set; only its menu items are, each by its own
                // name.
                var menu = control as MenuStrip;
                if (menu != null) {
                    SetMenuItemText(menu, rm);
                    continue;
                }

                var grid = control as DataGridView;
                if (grid != null) {
                    SetGridColumnText(grid, rm);
                    continue;
                }

                control.Text = rm.GetString(control.Name);
            }
        }

        /// <summary>
        /// Works depth-first, listing each parent before its children.
        /// </summary>
        private static List<Control> GetAllControls(Control start) {
            var controls = new List<Control> { start };
            foreach (Control c in start.Controls) {
                controls.Add(c);
                if (c.HasChildren) {
                    controls.AddRange(GetAllControls(c));
                }
            }

            return controls;
        }

        private static void SetMenuItemText(MenuStrip strip, LanguageResourceManager rm) {
            var items = GetToolStripMenuItems(strip);
            foreach (var item in items) {
                item.Text = rm.GetString(item.Name);
            }
        }

        private static List<ToolStripMenuItem> GetToolStripMenuItems(MenuStrip strip) {
            var items = new List<ToolStripMenuItem>();
            foreach (var item in strip.Items.OfType<ToolStripMenuItem>()) {
                PopulateToolStripItemList(item, items);
            }

            return items;
        }

        /// <summary>
        /// Recurses through drop-downs so that nested submenu items are included; separators and
        /// other non-menu items, and anything below them, are skipped.
        /// </summary>
        private static List<ToolStripMenuItem> PopulateToolStripItemList(ToolStripMenuItem item, List<ToolStripMenuItem> items) {
            items.Add(item);
            foreach (var dropDownItem in item.DropDownItems.OfType<ToolStripMenuItem>()) {
                PopulateToolStripItemList(dropDownItem, items);
            }

            return items;
        }

        /// <summary>
        /// Headers are keyed by column Name, not by the header's current text.
        /// </summary>
        private static void SetGridColumnText(DataGridView grid, LanguageResourceManager rm) {
            foreach (DataGridViewColumn col in grid.Columns) {
                col.HeaderText = rm.GetString(col.Name);
            }
        }
    }
}
