/*
 * A base dialog: derived forms pass a title, the checkbox's name and caption and a client width to
 * the protected constructor, then read the height and the checkbox after ShowDialog. OK closes the
 * dialog only when the height is a positive number, while Cancel or Escape closes it with
 * DialogResult.Cancel.
 */
using System;
using System.Windows.Forms;

namespace KtimaDGM.UI
{
    /// <summary>
    /// A dialog that asks a text height and one yes/no choice: the common part of frmGetKaek and frmComputeDgm.
    /// </summary>
    public class frmTextHeightChoice : Form
    {
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Label lblTxtHeight;
        private TextBox txtTxtHeight;
        protected CheckBox chkChoice;
        private Button btnOK;
        private Button btnCancel;

        /// <summary>
        /// Parses with the current culture, as the check in btnOK_Click does, so reading it after
        /// an OK result does not throw.
        /// </summary>
        public double ReturnTxtHeight => Convert.ToDouble(txtTxtHeight.Text);

        protected frmTextHeightChoice(string title, string choiceName, string choiceText, int width)
        {
            InitializeComponent();
            Text = title;
            chkChoice.Name = choiceName;
            chkChoice.Text = choiceText;
            ClientSize = new System.Drawing.Size(width, ClientSize.Height);
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            // For example "0", "-2" or "abc" show the warning and leave the dialog open.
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
            this.chkChoice = new System.Windows.Forms.CheckBox();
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
            // chkChoice
            // 
            this.chkChoice.AutoSize = true;
            this.chkChoice.Location = new System.Drawing.Point(12, 44);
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
            // frmTextHeightChoice
            // 
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(230, 112);
            this.Controls.Add(this.lblTxtHeight);
            this.Controls.Add(this.txtTxtHeight);
            this.Controls.Add(this.chkChoice);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "frmTextHeightChoice";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
