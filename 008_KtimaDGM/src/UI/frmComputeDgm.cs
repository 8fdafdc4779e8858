using System;
using System.Windows.Forms;

namespace KtimaDGM.UI
{
    /// <summary>
    /// Asks the text height of the redrawn codes and whether the PST_KAEK parcels that were found are deleted.
    /// </summary>
    public class frmComputeDgm : Form
    {
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Label lblTxtHeight;
        private TextBox txtTxtHeight;
        private CheckBox chkDelete;
        private Button btnOK;
        private Button btnCancel;

        public double ReturnTxtHeight => Convert.ToDouble(txtTxtHeight.Text);

        public bool ReturnIfDelete => chkDelete.Checked;

        public frmComputeDgm()
        {
            InitializeComponent();
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            if (!double.TryParse(txtTxtHeight.Text, out double height) || height <= 0)
            {
                MessageBox.Show("Δώστε θετικό ύψος κειμένου", "", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            DialogResult = DialogResult.OK;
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
            this.lblTxtHeight = new System.Windows.Forms.Label();
            this.txtTxtHeight = new System.Windows.Forms.TextBox();
            this.chkDelete = new System.Windows.Forms.CheckBox();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lblTxtHeight
            // 
            this.lblTxtHeight.AutoSize = true;
            this.lblTxtHeight.Location = new System.Drawing.Point(12, 15);
            this.lblTxtHeight.Name = "lblTxtHeight";
            this.lblTxtHeight.Text = "Ύψος κειμένου";
            // 
            // txtTxtHeight
            // 
            this.txtTxtHeight.Location = new System.Drawing.Point(130, 12);
            this.txtTxtHeight.Name = "txtTxtHeight";
            this.txtTxtHeight.Size = new System.Drawing.Size(80, 20);
            this.txtTxtHeight.Text = "1.0";
            // 
            // chkDelete
            // 
            this.chkDelete.AutoSize = true;
            this.chkDelete.Location = new System.Drawing.Point(12, 44);
            this.chkDelete.Name = "chkDelete";
            this.chkDelete.Text = "Διαγραφή των γεωτεμαχίων PST_KAEK που βρέθηκαν";
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(12, 76);
            this.btnOK.Name = "btnOK";
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(130, 76);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Text = "Άκυρο";
            // 
            // frmComputeDgm
            // 
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(360, 112);
            this.Controls.Add(this.lblTxtHeight);
            this.Controls.Add(this.txtTxtHeight);
            this.Controls.Add(this.chkDelete);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "frmComputeDgm";
            this.Text = "Υπολογισμός DGM_PROP_FINAL";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
