/*
 * Writes a form's control tree to an XML string and reads it back. Each saved control becomes an
 * element named after the control, holding its value as text or sub-elements, and its children go
 * under a Controls element. Restoring walks that XML and finds each child control by element name
 * through GetChildByName. SetControlValue parks list box selections in Tag, and
 * CopyControlValuesFromTag applies them later. Combo boxes marked by ComboboxSetTextBoxWithHistory
 * also save a history list joined with NUL characters. Exceptions while restoring are swallowed
 * one control at a time.
 */
#region

using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Serialization;
using Microsoft.Win32;
using System.Data;
using Strings = Microsoft.VisualBasic.Strings;

#endregion

namespace Sydevex.WinForm.SettingManager
{
    internal class UserWinFormSettings
    {
        /// <summary>
        /// Tag value that marks a combo box as keeping a typed-text history; it is set by
        /// ComboboxSetTextBoxWithHistory and tested before saving, before restoring and on
        /// LostFocus.
        /// </summary>
        private const string TEXTBOX_WITH_HISTORY_TAG = "TEXTBOX_WITH_HISTORY_TAG";
        private const string COLUMNS = "Columns";
        private const string DATA = "Data";
        private const string COMMA_SPLITTER = ",";

        /// <summary>
        /// Moves item to the front of a NUL-separated list and removes its earlier copy. Padding
        /// both strings with NUL makes only whole entries match: items "a\0b\0c" with item "b"
        /// become "\0a\0c\0" after Replace, then "\0b\0a\0c\0", then "b\0a\0c". An absent item is
        /// simply put first, and an empty item leaves items unchanged.
        /// </summary>
        private static string ComboBoxItemsAddItem(string items, string item)
        {
            if (string.IsNullOrEmpty(item))
                return items;

            if (!string.IsNullOrEmpty(items))
            {
                items = "\0" + items + "\0";
                item = "\0" + item + "\0";
                items = items.Replace(item, '\0'.ToString());
                items = item + items.Substring(1);
                items = items.Substring(1, items.Length - 2);
            }
            else
                items = item;

            return items;
        }

        private static string ComboBoxGetItems(ComboBox c)
        {
            var result = string.Empty;
            // Takes at most the first 10 items; the current text is then moved or added to the
            // front, so the result can hold 11 entries.
            for (var i = 0; i < c.Items.Count && i < 10; i++)
            {
                var item = c.Items[i].ToString();
                result += "\0" + item;
            }

            if (!string.IsNullOrEmpty(result))
                result = result.Substring(1);

            return ComboBoxItemsAddItem(result, c.Text);
        }

        private static void ComboBoxSetItems(ComboBox c, string s)
        {
            // An empty string keeps the current items; otherwise they are all replaced.
            if (string.IsNullOrEmpty(s))
                return;

            var items = s.Split('\0');
            c.Items.Clear();
            foreach (var t in items)
            {
                c.Items.Add(t);
            }
        }

        private static void ComboBoxOnLostFocus(object sender, EventArgs e)
        {
            var setting = (ComboBox) sender;
            // Only history combos react, and leaving the box puts its text at the top of its list.
            if (Convert.ToString(setting.Tag) == TEXTBOX_WITH_HISTORY_TAG)
                ComboBoxSetItems(setting, ComboBoxGetItems(setting));
        }

        private static XmlDocument XmlDocumentLoad(string s)
        {
            var doc = new XmlDocument();
            // With no resolver, external DTDs or entities named in the saved string are not
            // fetched.
            doc.XmlResolver = null;
            try
            {
                // Malformed XML throws XmlException, which passes on to the caller.
                doc.LoadXml(s);
            }
            catch (XmlException ex)
            {
                throw;
            }

            return doc;
        }

        /// <summary>
        /// Gives the element name for a plain container. Panels of a SplitContainer become SC1 and
        /// SC2, panels of a ToolStripContainer become C plus their index, and anything else uses
        /// its Name. A control with no Name throws, so every saved container needs one.
        /// </summary>
        private static string GetControlName(Control c)
        {
            if (c is SplitterPanel)
            {
                var split = (SplitContainer) c.Parent;
                return c.Equals(split.Panel1) ? "SC1" : "SC2";
            }

            if (c is ToolStripContentPanel || c is ToolStripPanel)
            {
                var index = c.Parent.Controls.IndexOf(c);
                return "C" + index;
            }

            if (!string.IsNullOrEmpty(c.Name)) return c.Name;

            var _in = "";
            if (c.Parent != null) _in = " in " + c.Parent.Name;

            throw new Exception(string.Format("Control {0} has no name defined!", c + _in));
        }

        /// <summary>
        /// Inverse of GetControlName when restoring. SC1 gives Panel1 and any other name gives
        /// Panel2. For a ToolStripContainer only the last character is read as the index, so
        /// indexes 0 to 9 map back. Otherwise the child is found by Name, and a missing one yields
        /// null, which SetControlValues ignores.
        /// </summary>
        private static Control GetChildByName(Control c, string s)
        {
            var container = c as SplitContainer;
            if (container != null)
            {
                if (s.Equals("SC1"))
                    return container.Panel1;
                return container.Panel2;
            }

            var toolStripContainer = c as ToolStripContainer;
            if (toolStripContainer != null)
            {
                var index = Convert.ToInt32(Strings.Right(s, 1));
                return toolStripContainer.Controls[index];
            }

            return c.Controls[s];
        }

        private static void ToolStripMenuItemCheckedChangedHandler(object sender, EventArgs e)
        {
            // The menu item's Tag holds the ToolStrip that it shows or hides.
            var tooltipItem = (ToolStripMenuItem) sender;
            ((ToolStrip) tooltipItem.Tag).Visible = tooltipItem.Checked;
        }

        private static void ContextMenuStripAddToolStripMenus(ContextMenuStrip m, ToolStripPanel t)
        {
            // Adds one checkable item per tool strip in the panel, checked when the strip is
            // visible, and skips strips whose own context menu is m.
            foreach (ToolStrip toolStrip in t.Controls)
                if (toolStrip.ContextMenuStrip == null || !toolStrip.ContextMenuStrip.Equals(m))
                {
                    ToolStripMenuItem tooltipItem;
                    m.Items.Add(tooltipItem = new ToolStripMenuItem(toolStrip.Text));
                    tooltipItem.Checked = toolStrip.Visible;
                    tooltipItem.CheckOnClick = true;
                    tooltipItem.Tag = toolStrip;
                    tooltipItem.CheckedChanged += ToolStripMenuItemCheckedChangedHandler;
                }
        }

        private static void ToolStripAddContextMenus(ToolStrip ts)
        {
            // Expects ts to sit in a ToolStripPanel inside a ToolStripContainer, or the cast
            // fails. The strip's context menu must be set, because the strips of every panel are
            // added to it.
            foreach (Control c in ((ToolStripContainer) ts.Parent.Parent).Controls)
                if (c is ToolStripPanel)
                    ContextMenuStripAddToolStripMenus(ts.ContextMenuStrip, (ToolStripPanel) c);
        }

        /// <summary>
        /// Appends the saved element of each direct child of c to m and skips children that produce
        /// none.
        /// </summary>
        private static void AppendControlValuesChildren(XmlNode m, Control c, Control[] excludes)
        {
            foreach (Control c1 in c.Controls)
            {
                var node = GetControlValues(m, c1, excludes);
                if (node != null)
                    m.AppendChild(node);
            }
        }

        private static bool ArrayContains(Array a, object v)
        {
            // A null excludes array excludes nothing.
            return a != null && Array.IndexOf(a, v) >= 0;
        }

        #region Static Methods

        /// <summary>
        /// Applies selections parked in Tag. A checked list box with Tag "0,2" checks items 0 and 2
        /// and unchecks the rest, and an empty Tag unchecks all. List boxes are selected the same
        /// way or cleared. Other containers recurse into their children.
        /// </summary>
        internal static void CopyControlValuesFromTag(Control c)
        {
            if (c != null)
            {
                // CheckedListBox derives from ListBox, so it has to be tested first.
                var list = c as CheckedListBox;
                if (list != null)
                {
                    var t = Convert.ToString(list.Tag);
                    if (!string.IsNullOrEmpty(t))
                    {
                        var ss = t.Split(',');
                        for (var i = 0; i <= list.Items.Count - 1; i++)
                            list.SetItemChecked(i, Array.IndexOf(ss, Convert.ToString(i)) >= 0);
                    }
                    else
                        for (var i = 0; i <= list.Items.Count - 1; i++)
                            list.SetItemChecked(i, false);
                }
                else
                {
                    var combo = c as ComboBox;
                    if (combo != null)
                    {
                        // A combo that is not a history combo takes its Tag as Text, and a null
                        // Tag gives an empty Text.
                        if (Convert.ToString(combo.Tag) != TEXTBOX_WITH_HISTORY_TAG)
                            combo.Text = Convert.ToString(combo.Tag);
                    }
                    else
                    {
                        var box = c as ListBox;
                        if (box != null)
                        {
                            var t = Convert.ToString(box.Tag);
                            if (!string.IsNullOrEmpty(t))
                            {
                                var ss = t.Split(',');
                                for (var i = 0; i <= box.Items.Count - 1; i++)
                                    box.SetSelected(i, Array.IndexOf(ss, Convert.ToString(i)) >= 0);
                            }
                            else
                                box.ClearSelected();
                        }
                        else if (c.Controls.Count > 0)
                            foreach (var x in c.Controls)
                                CopyControlValuesFromTag((Control) x);
                    }
                }
            }
        }

        /// <summary>
        /// Has to run before saving or restoring, because only combos carrying the marker Tag get
        /// their Items written and read.
        /// </summary>
        internal static void ComboboxSetTextBoxWithHistory(params ComboBox[] l)
        {
            foreach (var setting in l)
            {
                setting.Tag = TEXTBOX_WITH_HISTORY_TAG;
                setting.LostFocus += ComboBoxOnLostFocus;
            }
        }

        /// <summary>
        /// Entry point for saving; for a form, the root element is the form's own element as built
        /// by the Form overload.
        /// </summary>
        internal static string GetControlValues(ContainerControl f, Control[] excludes)
        {
            var doc = new XmlDocument();
            doc.AppendChild(GetControlValues(doc, f, excludes));
            return doc.OuterXml;
        }

        internal static void SetControlValues(ContainerControl f, string s)
        {
            var doc = XmlDocumentLoad(s);
            // The walk starts at the root element, whatever its name.
            if (doc.DocumentElement != null)
                SetControlValues(f, doc.DocumentElement);
        }

        #endregion

        #region GetControlValues

        /// <summary>
        /// Builds the element for one control and, for most types, elements for its children under
        /// a Controls element. Branch order matters where types overlap: CheckedListBox is tested
        /// before ListBox.
        /// </summary>
        private static XmlNode GetControlValues(XmlNode m, Control c, Control[] excludes)
        {
            XmlNode node = null;
            // An excluded control writes nothing and its children are not visited, except a
            // DataGridView, which still saves its column layout.
            var isExcluded = ArrayContains(excludes, c);
            var isRecursive = true;

            if (!isExcluded)
            {
                // The Form branch casts m to XmlDocument, so a form is handled only at the root. A
                // ComboBox with an empty Name falls through to the later tests. A plain container
                // gets a bare element only when it has children, and other controls without
                // children write nothing.
                if (c is CheckBox)
                    node = GetControlValue(m, (CheckBox) c);

                else if (c is CheckedListBox)
                    node = GetControlValue(m, (CheckedListBox) c);

                else if (c is ComboBox && !string.IsNullOrEmpty(c.Name))
                    node = GetControlValue(m, (ComboBox) c);

                else if (c is DataGrid)
                {
                    node = GetControlValue(m, (DataGrid) c);
                    // The grid's data is saved whole, so its inner controls are not walked; the
                    // same holds for PropertyGrid and up-down controls below.
                    isRecursive = false;
                }

                else if (c is DateTimePicker)
                    node = GetControlValue(m, (DateTimePicker) c);

                else if (c is Form)
                    node = GetControlValue((XmlDocument) m, (Form) c);

                else if (c is ListBox)
                    node = GetControlValue(m, (ListBox) c);

                else if (c is MaskedTextBox)
                    node = GetControlValue(m, (MaskedTextBox) c);

                else if (c is MdiClient)
                    //skip
                    {
                    }

                else if (c is MonthCalendar)
                    node = GetControlValue(m, (MonthCalendar) c);

                else if (c is PropertyGrid)
                {
                    node = GetControlValue(m, (PropertyGrid) c);
                    isRecursive = false;
                }

                else if (c is RadioButton)
                    node = GetControlValue(m, (RadioButton) c);

                else if (c is RichTextBox)
                    node = GetControlValue(m, (RichTextBox) c);

                else if (c is SplitContainer)
                    node = GetControlValue(m, (SplitContainer) c);

                else if (c is TabControl)
                    node = GetControlValue(m, (TabControl) c);

                else if (c is TextBox)
                    node = GetControlValue(m, (TextBox) c);

                else if (c is TrackBar)
                    node = GetControlValue(m, (TrackBar) c);

                else if (c is UpDownBase)
                {
                    node = GetControlValue(m, (UpDownBase) c);
                    isRecursive = false;
                }
                else if (c is UserControl)
                    node = GetControlValue(m, (UserControl) c);

                else if (c.Controls.Count > 0)
                    node = m.OwnerDocument.CreateElement(GetControlName(c));
            }

            // Runs whether or not the grid is excluded and replaces any bare container element
            // made above; the flag only drops the data.
            if (c is DataGridView)
                node = GetControlValue(m, (DataGridView) c, isExcluded);

            // A control without its own element never has its children saved.
            if (node != null && c.Controls.Count > 0 && isRecursive)
            {
                XmlNode m1 = node.OwnerDocument.CreateElement("Controls");
                node.AppendChild(m1);
                foreach (Control c1 in c.Controls)
                {
                    var node1 = GetControlValues(m1, c1, excludes);
                    if (node1 != null) m1.AppendChild(node1);
                }
            }

            return node;
        }
        /// <summary>
        /// An empty name yields null, so a control with no Name writes nothing; the element is
        /// created here and attached by the caller.
        /// </summary>
        private static XmlNode GetControlValue(XmlNode p, string c, string v)
        {
            XmlNode control = null;
            if (c != string.Empty)
            {
                control = p.OwnerDocument.CreateElement(c);
                control.InnerText = v;
            }

            return control;
        }

        private static XmlNode GetControlValue(XmlNode m, CheckBox c)
        {
            // Stored as the CheckState name: Checked, Unchecked or Indeterminate.
            return GetControlValue(m, c.Name, Convert.ToString(c.CheckState));
        }

        private static XmlNode GetControlValue(XmlNode m, CheckedListBox c)
        {
            var res = string.Empty;
            // Checked indices are joined by commas, e.g. "0,2", and no checked items gives an
            // empty string.
            foreach (var i in c.CheckedIndices) res += "," + i;

            if (!string.IsNullOrEmpty(res))
                res = res.Substring(1);
            return GetControlValue(m, c.Name, res);
        }

        private static XmlNode GetControlValue(XmlNode m, ComboBox c)
        {
            var node = m.OwnerDocument.CreateElement(c.Name);
            node.AppendChild(GetControlValue(m, "Text", c.Text));
            // History combos also store their list, as joined by ComboBoxGetItems.
            if (Convert.ToString(c.Tag).Equals(TEXTBOX_WITH_HISTORY_TAG))
                node.AppendChild(GetControlValue(m, "Items", ComboBoxGetItems(c)));
            return node;
        }

        private static XmlNode GetControlValue(XmlNode m, DataGrid c)
        {
            // Only a DataSet source is saved, as its XML; any other source gives no element.
            if (c.DataSource is DataSet)
                return GetControlValue(m, c.Name, ((DataSet) c.DataSource).GetXml());

            return null;
        }

        private static XmlNode GetControlValue(
            XmlNode m,
            DataGridView c,
            bool excluded)
        {
            var node = m.OwnerDocument.CreateElement(c.Name);
            // Data is written only for a grid that is not excluded and is bound to a DataSet.
            if (!excluded && c.DataSource is DataSet)
                node.AppendChild(GetControlValue(m, DATA, ((DataSet) c.DataSource).GetXml()));

            var node1 = m.OwnerDocument.CreateElement(COLUMNS);
            node.AppendChild(node1);
            foreach (DataGridViewColumn col in c.Columns)
            {
                var node2 = m.OwnerDocument.CreateElement(col.Name);
                // E.g. width 120 at display position 2 gives "120,2".
                node2.InnerText = string.Join(",", Convert.ToString(col.Width), col.DisplayIndex);
                node1.AppendChild(node2);
            }

            return node;
        }

        private static XmlNode GetControlValue(XmlNode m, DateTimePicker c)
        {
            // Written with the current culture; the matching SetControlValue reads it back the
            // same way.
            return GetControlValue(m, c.Name, Convert.ToString(c.Value));
        }

        private static XmlNode GetControlValue(XmlDocument m, Form c)
        {
            var res = c.WindowState;
            var width = c.Size.Width;
            var height = c.Size.Height;
            var X = c.Location.X;
            var Y = c.Location.Y;
            // A minimized form is saved as Normal with its restore bounds, so it reopens visible
            // at its normal size and place.
            if (c.WindowState == FormWindowState.Minimized)
            {
                res = FormWindowState.Normal;
                width = c.RestoreBounds.Width;
                height = c.RestoreBounds.Height;
                X = c.RestoreBounds.Location.X;
                Y = c.RestoreBounds.Location.Y;
            }

            var ctl = m.CreateElement(c.Name);
            m.AppendChild(ctl); //Put Form node in root node

            ctl.AppendChild(GetControlValue(ctl, "WindowState", Convert.ToString(res)));

            var node1 = m.CreateElement("Size");
            ctl.AppendChild(node1);
            node1.AppendChild(GetControlValue(ctl, "Width", Convert.ToString(width)));
            node1.AppendChild(GetControlValue(ctl, "Height", Convert.ToString(height)));

            node1 = m.CreateElement("Location");
            ctl.AppendChild(node1);
            node1.AppendChild(GetControlValue(ctl, "X", Convert.ToString(X)));
            node1.AppendChild(GetControlValue(ctl, "Y", Convert.ToString(Y)));
            return ctl;
        }

        private static XmlNode GetControlValue(XmlNode m, UserControl c)
        {
            // Works whether m is the document itself or a node inside it; only the size is
            // written.
            var doc = m as XmlDocument ?? m.OwnerDocument;
            var width = c.Size.Width;
            var height = c.Size.Height;
            var ctl = doc.CreateElement(c.Name);
            m.AppendChild(ctl);
            var node1 = doc.CreateElement("Size");
            ctl.AppendChild(node1);
            node1.AppendChild(GetControlValue(ctl, "Width", Convert.ToString(width)));
            node1.AppendChild(GetControlValue(ctl, "Height", Convert.ToString(height)));
            return ctl;
        }

        private static XmlNode GetControlValue(XmlNode m, ListBox c)
        {
            var res = "";
            // Selected indices are joined by commas, as for checked list boxes.
            foreach (var i in c.SelectedIndices) res += "," + i;

            if (!string.IsNullOrEmpty(res))
                res = res.Substring(1);
            return GetControlValue(m, c.Name, res);
        }

        private static XmlNode GetControlValue(XmlNode m, MaskedTextBox c)
        {
            return GetControlValue(m, c.Name, c.Text);
        }

        private static XmlNode GetControlValue(XmlNode m, MonthCalendar c)
        {
            var node = m.OwnerDocument.CreateElement(c.Name);
            // End is written before Start; restoring looks both up by name, so the order does not
            // matter.
            node.AppendChild(GetControlValue(m, "End", Convert.ToString(c.SelectionRange.End)));
            node.AppendChild(GetControlValue(m, "Start", Convert.ToString(c.SelectionRange.Start)));
            return node;
        }

        private static XmlNode GetControlValue(XmlNode m, PropertyGrid c)
        {
            var node = m.OwnerDocument.CreateElement(c.Name);
            m.AppendChild(node);
            node.AppendChild(GetControlValue(node, "PropertySort", c.PropertySort.ToString()));
            if (c.SelectedObject != null)
            {
                var tw = new StringWriter();
                // The selected object is stored with XmlSerializer for its runtime type, so that
                // type must be XML-serializable.
                var serializer = new XmlSerializer(c.SelectedObject.GetType());
                serializer.Serialize(tw, c.SelectedObject);
                node.AppendChild(GetControlValue(m, "SelectedObject", tw.ToString()));
            }

            // The node was appended above, so returning null keeps the caller from appending it
            // again.
            return null;
        }

        private static XmlNode GetControlValue(XmlNode m, RadioButton c)
        {
            return GetControlValue(m, c.Name, Convert.ToString(c.Checked));
        }

        private static XmlNode GetControlValue(XmlNode m, RichTextBox c)
        {
            var ms = new MemoryStream();
            // Saved as RTF markup.
            c.SaveFile(ms, RichTextBoxStreamType.RichText);
            ms.Position = 0;
            var reader = new StreamReader(ms);
            var val = reader.ReadToEnd();
            return GetControlValue(m, c.Name, val);
        }

        private static XmlNode GetControlValue(XmlNode m, SplitContainer c)
        {
            var node = m.OwnerDocument.CreateElement(c.Name);
            var size = c.Orientation == Orientation.Horizontal
                ? c.Height
                : c.Width;
            // A zero size is taken as 1 so the division cannot fail; the distance is saved as a
            // share of the size, e.g. 150 of 600 gives 0.25.
            if (size == 0) size = 1;
            node.AppendChild(GetControlValue(m, "SplitterDistanceRate",
                Convert.ToString((double) c.SplitterDistance / size)));
            return node;
        }

        private static XmlNode GetControlValue(XmlNode m, TabControl c)
        {
            var node = m.OwnerDocument.CreateElement(c.Name);
            node.AppendChild(GetControlValue(m, "SelectedIndex", Convert.ToString(c.SelectedIndex)));
            return node;
        }

        private static XmlNode GetControlValue(XmlNode m, TextBox c)
        {
            return GetControlValue(m, c.Name, c.Text);
        }

        private static XmlNode GetControlValue(XmlNode m, TrackBar c)
        {
            return GetControlValue(m, c.Name, Convert.ToString(c.Value));
        }

        private static XmlNode GetControlValue(XmlNode m, UpDownBase c)
        {
            return GetControlValue(m, c.Name, c.Text);
        }

        private static XmlNode GetControlValue(XmlNode m, ToolStripContainer c, Control[] excludes)
        {
            return m.OwnerDocument.CreateElement(GetControlName(c));
        }

        #endregion

        #region SetControlValues

        /// <summary>
        /// Restores one control from its element, then each child element under Controls. Controls
        /// with data bindings are left to their bindings, while grids, forms, split and tab
        /// containers, property grids and user controls are restored regardless.
        /// </summary>
        private static void SetControlValues(Control c, XmlNode m)
        {
            // An exception stops this control and its children but not its siblings, since each
            // child call has its own catch.
            try
            {
                if (c != null)
                {
                    if (c is CheckBox && c.DataBindings.Count == 0)
                        SetControlValue((CheckBox) c, m);

                    else if (c is CheckedListBox && c.DataBindings.Count == 0)
                        SetControlValue((CheckedListBox) c, m);

                    else if (c is ComboBox && c.DataBindings.Count == 0)
                        SetControlValue((ComboBox) c, m);

                    else if (c is DataGrid)
                        SetControlValue((DataGrid) c, m);

                    else if (c is DataGridView)
                        SetControlValue((DataGridView) c, m);

                    else if (c is DateTimePicker && c.DataBindings.Count == 0)
                        SetControlValue((DateTimePicker) c, m);

                    else if (c is Form)
                        SetControlValue((Form) c, m);

                    else if (c is ListBox && c.DataBindings.Count == 0)
                        SetControlValue((ListBox) c, m);

                    else if (c is MonthCalendar && c.DataBindings.Count == 0)
                        SetControlValue((MonthCalendar) c, m);

                    else if (c is MaskedTextBox && c.DataBindings.Count == 0)
                        SetControlValue((MaskedTextBox) c, m);

                    else if (c is RadioButton && c.DataBindings.Count == 0)
                        SetControlValue((RadioButton) c, m);

                    else if (c is RichTextBox && c.DataBindings.Count == 0)
                        SetControlValue((RichTextBox) c, m);

                    else if (c is PropertyGrid)
                        SetControlValue((PropertyGrid) c, m);

                    else if (c is SplitContainer)
                        SetControlValue((SplitContainer) c, m);

                    else if (c is TabControl)
                        SetControlValue((TabControl) c, m);

                    else if (c is TextBox && c.DataBindings.Count == 0)
                        SetControlValue((TextBox) c, m);

                    else if (c is TrackBar && c.DataBindings.Count == 0)
                        SetControlValue((TrackBar) c, m);

                    else if (c is UpDownBase && c.DataBindings.Count == 0)
                        SetControlValue((UpDownBase) c, m);
                    else if (c is UserControl)
                        SetControlValue((UserControl) c, m);

                    // m is reused from here: the child list of the Controls node is taken once,
                    // then m moves to each child element.
                    m = m.SelectSingleNode("Controls");
                    if (m != null)
                        foreach (var t in m.ChildNodes)
                        {
                            m = (XmlNode) t;
                            if (m.NodeType == XmlNodeType.Element)
                            {
                                if (m.Name.Equals("ckbLayers"))
                                {
                                    GetChildByName(c,m.Name);

                                }
                                // A child element with no matching control gives null, which the
                                // recursive call skips.
                                SetControlValues(GetChildByName(c, m.Name), m);
                            }
                        }
                }
            }
            catch
            {
            }
        }
        /// <summary>
        /// Applies the saved Size and, if present, the Location; a location whose bounds no screen
        /// fully holds falls back to (0, 0).
        /// </summary>
        private static void SetControlValue(UserControl c, XmlNode m)
        {
            var child = m.SelectSingleNode("Size");
            if (child != null)
            {
                var size = c.Size;
                var xc = child.SelectSingleNode("Width");
                if (xc != null) size.Width = Convert.ToInt32(xc.InnerText);
                xc = child.SelectSingleNode("Height");
                if (xc != null) size.Height = Convert.ToInt32(xc.InnerText);
                c.Size = size;
            }

            child = m.SelectSingleNode("Location");
            if (child != null)
            {
                var point = c.Location;
                var xc = child.SelectSingleNode("X");
                if (xc != null) point.X = Convert.ToInt32(xc.InnerText);
                xc = child.SelectSingleNode("Y");
                if (xc != null) point.Y = Convert.ToInt32(xc.InnerText);
                c.Location = point;

                if (!Screen.AllScreens.Any(x => x.Bounds.Contains(c.Bounds)))
                    c.Location = new Point();
            }
        }
        private static void SetControlValue(CheckBox c, XmlNode m)
        {
            // Any text other than Checked or Unchecked, empty text included, gives Indeterminate.
            if (m.InnerText.Equals(CheckState.Checked.ToString()))
                c.CheckState = CheckState.Checked;
            else if (m.InnerText.Equals(CheckState.Unchecked.ToString()))
                c.CheckState = CheckState.Unchecked;
            else
                c.CheckState = CheckState.Indeterminate;
        }

        private static void SetControlValue(CheckedListBox c, XmlNode m)
        {
            if (!string.IsNullOrEmpty(m.InnerText))
            {
                var ss = m.InnerText.Split(Convert.ToChar(COMMA_SPLITTER));
                for (var i = 0; i < c.Items.Count; i++)
                    c.SetItemCheckState(i, ss.Contains(Convert.ToString(i)) ? CheckState.Checked : CheckState.Unchecked);
            }
            // Tag keeps the saved indices so CopyControlValuesFromTag can apply them again; empty
            // text changes no checks.
            c.Tag = m.InnerText;
        }

        private static void SetControlValue(ComboBox c, XmlNode m)
        {
            XmlNode i;
            if (Convert.ToString(c.Tag) == TEXTBOX_WITH_HISTORY_TAG)
            {
                i = m.SelectSingleNode("Items");
                var items = string.Empty;
                if (i != null)
                    items = i.InnerText;

                // Merges the saved history with the current items and text. Going from the last
                // item to the first keeps the current items in their order at the top: saved
                // "x\0y" with items a, b gives "b\0x\0y", then "a\0b\0x\0y".
                for (var ii = c.Items.Count - 1; ii >= 0; ii += -1)
                    items = ComboBoxItemsAddItem(items, Convert.ToString(c.Items[ii]));

                if (!string.IsNullOrEmpty(c.Text))
                    items = ComboBoxItemsAddItem(items, c.Text);

                ComboBoxSetItems(c, items);

                i = m.SelectSingleNode("Text");
                // A missing Text element throws here, and SetControlValues catches it.
                c.Text = i.InnerText;
            }
            else
            {
                i = m.SelectSingleNode("Text");
                c.Text = i.InnerText;
            }
        }

        /// <summary>
        /// Data is restored only into a DataSet source, and the element's whole text is the DataSet
        /// XML.
        /// </summary>
        private static void SetControlValue(DataGrid c, XmlNode m)
        {
            if (c.DataSource is DataSet)
                SetControlValue((DataSet) c.DataSource, m.InnerText);
        }

        private static void SetControlValue(DataGridView c, XmlNode m)
        {
            XmlNode i;
            if (c.DataSource is DataSet)
            {
                i = m.SelectSingleNode(DATA);
                if (i != null) SetControlValue((DataSet) c.DataSource, i.InnerText);
            }

            i = m.SelectSingleNode(COLUMNS);
            if (i != null)
            {
                var columns = new SortedList<int, DataGridViewColumn>();
                foreach (XmlNode node in i.ChildNodes)
                {
                    // Column elements whose name matches no column are skipped; a saved display
                    // index that repeats makes SortedList.Add throw.
                    var col = c.Columns[node.Name];
                    if (col != null)
                    {
                        var ss = node.InnerText.Split(Convert.ToChar(COMMA_SPLITTER));
                        col.Width = Convert.ToInt32(ss[0]);
                        columns.Add(Convert.ToInt32(ss[1]), col);
                    }

                    // DisplayIndex is set in ascending order of the saved index, so each column
                    // lands at its saved place.
                    for (var ii = 0; ii < columns.Count; ii++)
                        columns.Values[ii].DisplayIndex = columns.Keys[ii];
                }
            }
        }

        private static void SetControlValue(DataSet ds, string v)
        {
            // Clone copies only the schema. Reading into the clone, then Clear plus Merge, refills
            // the bound DataSet in place, so grids bound to it keep working.
            var ds1 = ds.Clone();
            var r = new StringReader(v);
            ds1.ReadXml(r);
            ds.Clear();
            ds.Merge(ds1);
        }

        private static void SetControlValue(DateTimePicker c, XmlNode m)
        {
            // Read with the current culture, as Convert.ToString wrote it.
            c.Value = Convert.ToDateTime(m.InnerText);
        }

        private static void SetControlValue(Form c, XmlNode m)
        {
            XmlNode i;
            var node = m.SelectSingleNode("WindowState");
            // Parsed case-insensitively; unknown text leaves WindowState as it is.
            if (node != null && Enum.TryParse(node.InnerText, true, out FormWindowState state))
                c.WindowState = state;

            i = m.SelectSingleNode("Size");
            if (i != null)
            {
                var size = c.Size;
                var xc = i.SelectSingleNode("Width");
                if (xc != null) size.Width = Convert.ToInt32(xc.InnerText);
                xc = i.SelectSingleNode("Height");
                if (xc != null) size.Height = Convert.ToInt32(xc.InnerText);
                c.Size = size;
            }

            i = m.SelectSingleNode("Location");
            if (i != null)
            {
                var point = c.Location;
                var xc = i.SelectSingleNode("X");
                if (xc != null) point.X = Convert.ToInt32(xc.InnerText);
                xc = i.SelectSingleNode("Y");
                if (xc != null) point.Y = Convert.ToInt32(xc.InnerText);
                c.Location = point;

                // Contains needs the whole window on one screen: a saved X of 2500 on a single
                // 1920-wide screen moves the form to (0, 0).
                if (!Screen.AllScreens.Any(x => x.Bounds.Contains(c.Bounds)))
                    c.Location = new Point();
            }
        }

        private static void SetControlValue(ListBox c, XmlNode m)
        {
            // Only parks the indices; they take effect when CopyControlValuesFromTag runs, as
            // UIManager.SetUserSettings does right after restoring.
            c.Tag = m.InnerText;
        }

        private static void SetControlValue(MaskedTextBox c, XmlNode m)
        {
            c.Text = m.InnerText;
        }

        private static void SetControlValue(MonthCalendar c, XmlNode m)
        {
            // A missing Start or End keeps the default of a new SelectionRange.
            var rng = new SelectionRange();
            var node = m.SelectSingleNode("Start");
            if (node != null) rng.Start = Convert.ToDateTime(node.InnerText);
            node = m.SelectSingleNode("End");
            if (node != null) rng.End = Convert.ToDateTime(node.InnerText);
            c.SelectionRange = rng;
        }

        private static void SetControlValue(PropertyGrid c, XmlNode m)
        {
            var node = m.SelectSingleNode("PropertySort");
            // PropertySort must be present, and the grid must already have a SelectedObject, whose
            // type drives deserialization.
            c.PropertySort = (PropertySort) Enum.Parse(typeof(PropertySort), node.InnerText);
            node = m.SelectSingleNode("SelectedObject");
            if (node != null)
            {
                var tr = new StringReader(node.InnerText);
                var serializer = new XmlSerializer(c.SelectedObject.GetType());
                c.SelectedObject = serializer.Deserialize(tr);
            }
        }

        private static void SetControlValue(RadioButton c, XmlNode m)
        {
            c.Checked = Convert.ToBoolean(m.InnerText);
        }

        private static void SetControlValue(RichTextBox c, XmlNode m)
        {
            var ms = new MemoryStream();
            // StreamWriter writes UTF-8, which LoadFile then reads as RTF.
            var w = new StreamWriter(ms);
            w.Write(m.InnerText);
            w.Flush();
            ms.Position = 0;
            c.LoadFile(ms, RichTextBoxStreamType.RichText);
        }

        private static void SetControlValue(SplitContainer c, XmlNode m)
        {
            var node = m.SelectSingleNode("SplitterDistanceRate");
            if (node != null)
            {
                var size = c.Orientation == Orientation.Horizontal
                    ? c.Height
                    : c.Width;
                // The share is scaled to the current size, e.g. 0.25 of 800 gives 200. A result
                // outside 5% to 95% of the size, such as 16 of 800, resets the splitter to the
                // middle.
                c.SplitterDistance = (int) (size * double.Parse(node.InnerText));
                if (c.SplitterDistance < .05 * size || c.SplitterDistance > .95 * size) c.SplitterDistance = size / 2;
            }
        }

        private static void SetControlValue(TabControl c, XmlNode m)
        {
            var node = m.SelectSingleNode("SelectedIndex");
            // A missing element keeps the current tab.
            if (node != null)
                c.SelectedIndex = Convert.ToInt32(node.InnerText);
        }

        private static void SetControlValue(TextBox c, XmlNode m)
        {
            c.Text = m.InnerText;
        }

        private static void SetControlValue(TrackBar c, XmlNode m)
        {
            // A value outside the TrackBar's range throws, and the caller's catch drops the rest
            // of this control.
            c.Value = Convert.ToInt32(m.InnerText);
        }

        private static void SetControlValue(UpDownBase c, XmlNode m)
        {
            c.Text = m.InnerText;
        }

        #endregion
    }
}
