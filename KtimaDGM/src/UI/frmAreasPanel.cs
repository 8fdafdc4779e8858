/*
 * Lets the user mark which PST_KAEK and DGM_PROP_FINAL parcels are theirs and which type a part
 * claimed by both gets, then computes the parts with Area.ComputeAreas and draws them. The
 * constructor fills two checked lists from the parcels' IsOurs flags in list order. CreateAreas
 * writes the checks back by the same index, so each list box must stay in step with its Obdevik
 * list. The type choice is kept in the static checkedArea, so the next panel opens with it.
 * btnCompute_Click checks the text height, draws the parts and closes the panel.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Gssoft.Gscad.DatabaseServices;
using KtimaDGM.Classes;

namespace KtimaDGM.UI
{
    /// <summary>
    /// The panel of KTM_CreateAreas: the user marks the parcels and the AREA_A and AREA_D parts are drawn.
    /// </summary>
    public class frmAreasPanel : Form
    {
        /// <summary>
        /// The type ("TypeA" or "TypeD") given to a part that both the old and the new parcels claim (Area.AreaTypeEnum).
        /// </summary>
        public static string checkedArea = "TypeA";

        /// <summary>
        /// These are the caller's own lists. CreateAreas sets IsOurs on their items, so the caller
        /// sees the user's marks afterwards.
        /// </summary>
        private readonly List<Obdevik> pst;
        private readonly List<Obdevik> final;
        private readonly double toler;

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Label lblPst;
        private System.Windows.Forms.Label lblFinal;
        private CheckedListBox lstPst;
        private CheckedListBox lstFinal;
        private GroupBox grpAny;
        private RadioButton rdbTypeA;
        private RadioButton rdbTypeD;
        private System.Windows.Forms.Label lblTxtHeight;
        private TextBox txtTxtHeight;
        private Button btnCompute;
        private Button btnClose;

        public frmAreasPanel(List<Obdevik> pst, List<Obdevik> final, double toler)
        {
            InitializeComponent();
            this.pst = pst;
            this.final = final;
            this.toler = toler;
            foreach (var obdevik in pst)
                lstPst.Items.Add(obdevik.Code, obdevik.IsOurs);
            foreach (var obdevik in final)
                lstFinal.Items.Add(obdevik.Code, obdevik.IsOurs);
            rdbTypeD.Checked = checkedArea == "TypeD";
            rdbTypeA.Checked = !rdbTypeD.Checked;
        }

        /// <summary>
        /// Marks the checked parcels as ours, computes the parts and draws them in the order of their codes:
        /// AREA_A ("ΤΜΗΜΑ Αn", taken off our parcels) and AREA_D ("ΤΜΗΜΑ Δn", added to them), each with its label.
        /// </summary>
        internal List<Area> CreateAreas(double txtHeight)
        {
            for (int i = 0; i < pst.Count; i++)
                pst[i].IsOurs = lstPst.GetItemChecked(i);
            for (int i = 0; i < final.Count; i++)
                final[i].IsOurs = lstFinal.GetItemChecked(i);
            // Stored before computing, so that a later panel's constructor restores this choice.
            checkedArea = rdbTypeD.Checked ? "TypeD" : "TypeA";

            var areas = Area.ComputeAreas(pst, final, toler);
            // Parts are split by name prefix, so a part whose name has neither prefix is neither
            // drawn nor returned.
            var typeA = areas.Where(x => x.Name.StartsWith("ΤΜΗΜΑ Α")).ToList();
            var typeD = areas.Where(x => x.Name.StartsWith("ΤΜΗΜΑ Δ")).ToList();
            // a modeless panel changes the drawing only with the document locked
            using (Active.Document.LockDocument())
            {
                // The AREA_ layers are created before any entity is appended to them.
                foreach (var layer in LayerWithColor.GetLayerWithColors().Where(x => x.LayerName.StartsWith("AREA_")))
                    Active.CreateLayer(layer.LayerName, layer.CadColor, LineWeight.ByLineWeightDefault);

                foreach (var (parts, layer) in new[] { (typeA, "AREA_A"), (typeD, "AREA_D") })
                {
                    // The first seven characters are the prefix "ΤΜΗΜΑ Α" or "ΤΜΗΜΑ Δ", so
                    // Substring(7) is the part number: "ΤΜΗΜΑ Α10" gives 10. Sorting as integers
                    // puts Α2 before Α10, where a text sort would not.
                    foreach (var area in parts.OrderBy(x => Convert.ToInt32(x.Name.Substring(7))))
                    {
                        Active.AppendEntities(Active.LowReverseConverter.GetPolyline(area.Polygon), layer);
                        Active.AppendEntity(new DBText
                        {
                            TextString = area.Name,
                            Position = Active.LowReverseConverter.GetPoint3d(area.Polygon.InteriorPoint),
                            Height = txtHeight,
                            Layer = layer + "-labels"
                        });
                        // The "0.###" format keeps up to three decimals: 12.3456 prints as 12.346
                        // and 12 prints as 12.
                        Active.Editor.WriteMessage("\n" + area.Name + " (" + area.CodePst + " -> " + area.CodeNew + "): " + area.PolyArea.ToString("0.###") + " τ.μ.");
                    }
                }
            }
            Active.Editor.WriteMessage(string.Format("\nAREA_A: {0}, AREA_D: {1}", typeA.Count, typeD.Count));
            return typeA.Concat(typeD).ToList();
        }

        private void btnCompute_Click(object sender, EventArgs e)
        {
            // The height is parsed in the current culture. A non-number, zero or a negative height
            // shows a warning and leaves the panel open.
            if (!double.TryParse(txtTxtHeight.Text, out double height) || height <= 0)
            {
                MessageBox.Show("Δώστε θετικό ύψος κειμένου", "", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            CreateAreas(height);
            Close();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.lblPst = new System.Windows.Forms.Label();
            this.lblFinal = new System.Windows.Forms.Label();
            this.lstPst = new System.Windows.Forms.CheckedListBox();
            this.lstFinal = new System.Windows.Forms.CheckedListBox();
            this.grpAny = new System.Windows.Forms.GroupBox();
            this.rdbTypeA = new System.Windows.Forms.RadioButton();
            this.rdbTypeD = new System.Windows.Forms.RadioButton();
            this.lblTxtHeight = new System.Windows.Forms.Label();
            this.txtTxtHeight = new System.Windows.Forms.TextBox();
            this.btnCompute = new System.Windows.Forms.Button();
            this.btnClose = new System.Windows.Forms.Button();
            this.grpAny.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblPst
            // 
            this.lblPst.AutoSize = true;
            this.lblPst.Location = new System.Drawing.Point(12, 9);
            this.lblPst.Name = "lblPst";
            this.lblPst.Text = "Δικά μας PST_KAEK";
            // 
            // lblFinal
            // 
            this.lblFinal.AutoSize = true;
            this.lblFinal.Location = new System.Drawing.Point(192, 9);
            this.lblFinal.Name = "lblFinal";
            this.lblFinal.Text = "Δικά μας DGM_PROP_FINAL";
            // 
            // lstPst
            // 
            this.lstPst.CheckOnClick = true;
            this.lstPst.Location = new System.Drawing.Point(12, 28);
            this.lstPst.Name = "lstPst";
            this.lstPst.Size = new System.Drawing.Size(170, 180);
            // 
            // lstFinal
            // 
            this.lstFinal.CheckOnClick = true;
            this.lstFinal.Location = new System.Drawing.Point(192, 28);
            this.lstFinal.Name = "lstFinal";
            this.lstFinal.Size = new System.Drawing.Size(170, 180);
            // 
            // grpAny
            // 
            this.grpAny.Controls.Add(this.rdbTypeA);
            this.grpAny.Controls.Add(this.rdbTypeD);
            this.grpAny.Location = new System.Drawing.Point(12, 216);
            this.grpAny.Name = "grpAny";
            this.grpAny.Size = new System.Drawing.Size(350, 68);
            this.grpAny.Text = "Τμήμα μεταξύ δύο δικών μας γεωτεμαχίων";
            // 
            // rdbTypeA
            // 
            this.rdbTypeA.AutoSize = true;
            this.rdbTypeA.Location = new System.Drawing.Point(10, 19);
            this.rdbTypeA.Name = "rdbTypeA";
            this.rdbTypeA.Text = "Αποκοπτόμενο (AREA_A)";
            // 
            // rdbTypeD
            // 
            this.rdbTypeD.AutoSize = true;
            this.rdbTypeD.Location = new System.Drawing.Point(10, 42);
            this.rdbTypeD.Name = "rdbTypeD";
            this.rdbTypeD.Text = "Διεκδικούμενο (AREA_D)";
            // 
            // lblTxtHeight
            // 
            this.lblTxtHeight.AutoSize = true;
            this.lblTxtHeight.Location = new System.Drawing.Point(12, 295);
            this.lblTxtHeight.Name = "lblTxtHeight";
            this.lblTxtHeight.Text = "Ύψος κειμένου";
            // 
            // txtTxtHeight
            // 
            this.txtTxtHeight.Location = new System.Drawing.Point(130, 292);
            this.txtTxtHeight.Name = "txtTxtHeight";
            this.txtTxtHeight.Size = new System.Drawing.Size(80, 20);
            this.txtTxtHeight.Text = "1.0";
            // 
            // btnCompute
            // 
            this.btnCompute.Location = new System.Drawing.Point(12, 324);
            this.btnCompute.Name = "btnCompute";
            this.btnCompute.Size = new System.Drawing.Size(100, 23);
            this.btnCompute.Text = "Υπολογισμός";
            this.btnCompute.Click += new System.EventHandler(this.btnCompute_Click);
            // 
            // btnClose
            // 
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnClose.Location = new System.Drawing.Point(262, 324);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(100, 23);
            this.btnClose.Text = "Κλείσιμο";
            this.btnClose.Click += (s, e) => Close();
            // 
            // frmAreasPanel
            // 
            this.AcceptButton = this.btnCompute;
            this.CancelButton = this.btnClose;
            this.ClientSize = new System.Drawing.Size(374, 359);
            this.Controls.Add(this.lblPst);
            this.Controls.Add(this.lblFinal);
            this.Controls.Add(this.lstPst);
            this.Controls.Add(this.lstFinal);
            this.Controls.Add(this.grpAny);
            this.Controls.Add(this.lblTxtHeight);
            this.Controls.Add(this.txtTxtHeight);
            this.Controls.Add(this.btnCompute);
            this.Controls.Add(this.btnClose);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "frmAreasPanel";
            this.Text = "Τμήματα AREA_A / AREA_D";
            this.grpAny.ResumeLayout(false);
            this.grpAny.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
