/*
 * A dialog whose six check boxes choose what KTM_PrepareDwg removes. The caller reads the return
 * properties after the dialog closes. Every box starts checked except the one for detaching xrefs.
 */
using System;
using System.Windows.Forms;

namespace KtimaDGM.UI
{
    /// <summary>
    /// Asks what KTM_PrepareDwg removes from the drawing.
    /// </summary>
    public class frmPrepareDwg : Form
    {
        private System.ComponentModel.IContainer components = null;
        private CheckBox chkDetachAllImages;
        private CheckBox chkExplodeAllBlocks;
        private CheckBox chkDetachAllOLE;
        private CheckBox chkRemoveAllProxy;
        private CheckBox chkBindAllXrefs;
        private CheckBox chkDetachAllXrefs;
        private Button btnOK;
        private Button btnCancel;

        /// <summary>
        /// OK and Cancel both close the dialog through their DialogResult, so the caller must check
        /// which result came back before trusting these values.
        /// </summary>
        public bool returnDetachAllImages => chkDetachAllImages.Checked;
        public bool returnExplodeAllBlocks => chkExplodeAllBlocks.Checked;
        public bool returnDetachAllOLE => chkDetachAllOLE.Checked;
        public bool returnRemoveAllProxy => chkRemoveAllProxy.Checked;
        public bool returnBindAllXrefs => chkBindAllXrefs.Checked;
        public bool returnDetachAllXrefs => chkDetachAllXrefs.Checked;

        public frmPrepareDwg()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Enter acts as OK and Escape as Cancel through AcceptButton and CancelButton.
        /// </summary>
        private void InitializeComponent()
        {
            this.chkDetachAllImages = new System.Windows.Forms.CheckBox();
            this.chkExplodeAllBlocks = new System.Windows.Forms.CheckBox();
            this.chkDetachAllOLE = new System.Windows.Forms.CheckBox();
            this.chkRemoveAllProxy = new System.Windows.Forms.CheckBox();
            this.chkBindAllXrefs = new System.Windows.Forms.CheckBox();
            this.chkDetachAllXrefs = new System.Windows.Forms.CheckBox();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // chkDetachAllImages
            // 
            this.chkDetachAllImages.AutoSize = true;
            this.chkDetachAllImages.Checked = true;
            this.chkDetachAllImages.Location = new System.Drawing.Point(12, 12);
            this.chkDetachAllImages.Name = "chkDetachAllImages";
            this.chkDetachAllImages.Text = "Αποσύνδεση εικόνων";
            // 
            // chkExplodeAllBlocks
            // 
            this.chkExplodeAllBlocks.AutoSize = true;
            this.chkExplodeAllBlocks.Checked = true;
            this.chkExplodeAllBlocks.Location = new System.Drawing.Point(12, 36);
            this.chkExplodeAllBlocks.Name = "chkExplodeAllBlocks";
            this.chkExplodeAllBlocks.Text = "Διάσπαση blocks";
            // 
            // chkDetachAllOLE
            // 
            this.chkDetachAllOLE.AutoSize = true;
            this.chkDetachAllOLE.Checked = true;
            this.chkDetachAllOLE.Location = new System.Drawing.Point(12, 60);
            this.chkDetachAllOLE.Name = "chkDetachAllOLE";
            this.chkDetachAllOLE.Text = "Διαγραφή OLE";
            // 
            // chkRemoveAllProxy
            // 
            this.chkRemoveAllProxy.AutoSize = true;
            this.chkRemoveAllProxy.Checked = true;
            this.chkRemoveAllProxy.Location = new System.Drawing.Point(12, 84);
            this.chkRemoveAllProxy.Name = "chkRemoveAllProxy";
            this.chkRemoveAllProxy.Text = "Διαγραφή Proxy";
            // 
            // chkBindAllXrefs
            // 
            this.chkBindAllXrefs.AutoSize = true;
            this.chkBindAllXrefs.Checked = true;
            this.chkBindAllXrefs.Location = new System.Drawing.Point(12, 108);
            this.chkBindAllXrefs.Name = "chkBindAllXrefs";
            this.chkBindAllXrefs.Text = "Bind xrefs";
            // 
            // chkDetachAllXrefs
            // 
            this.chkDetachAllXrefs.AutoSize = true;
            this.chkDetachAllXrefs.Location = new System.Drawing.Point(12, 132);
            this.chkDetachAllXrefs.Name = "chkDetachAllXrefs";
            this.chkDetachAllXrefs.Text = "Αποσύνδεση xrefs";
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Location = new System.Drawing.Point(12, 164);
            this.btnOK.Name = "btnOK";
            this.btnOK.Text = "OK";
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(120, 164);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Text = "Άκυρο";
            // 
            // frmPrepareDwg
            // 
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(220, 200);
            this.Controls.Add(this.chkDetachAllImages);
            this.Controls.Add(this.chkExplodeAllBlocks);
            this.Controls.Add(this.chkDetachAllOLE);
            this.Controls.Add(this.chkRemoveAllProxy);
            this.Controls.Add(this.chkBindAllXrefs);
            this.Controls.Add(this.chkDetachAllXrefs);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "frmPrepareDwg";
            this.Text = "Προετοιμασία σχεδίου";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
