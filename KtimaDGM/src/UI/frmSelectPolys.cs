/*
 * A checked list of parcel codes, with one row per Obdevik in list order. Each row starts checked
 * from ToBeCreated, and reading ReturnObdevikList writes each row's check back to ToBeCreated.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using KtimaDGM.Classes;

namespace KtimaDGM.UI
{
    /// <summary>
    /// Lets the user choose which parcels get a table: the checked ones are to be created.
    /// </summary>
    public class frmSelectPolys : Form
    {
        private readonly List<Obdevik> obdeviks;

        private System.ComponentModel.IContainer components = null;
        private CheckedListBox lstPolys;
        private Button btnOK;
        private Button btnCancel;

        /// <summary>
        /// The getter changes the parcels. Each read copies the checks onto the list passed to the
        /// constructor and returns that same list, with index i matching row i.
        /// </summary>
        public List<Obdevik> ReturnObdevikList
        {
            get
            {
                for (int i = 0; i < obdeviks.Count; i++)
                    obdeviks[i].ToBeCreated = lstPolys.GetItemChecked(i);
                return obdeviks;
            }
        }

        public frmSelectPolys(List<Obdevik> obdeviks)
        {
            InitializeComponent();
            this.obdeviks = obdeviks;
            foreach (var obdevik in obdeviks)
                lstPolys.Items.Add(obdevik.Code, obdevik.ToBeCreated);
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
            this.lstPolys = new System.Windows.Forms.CheckedListBox();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // lstPolys
            // 
            this.lstPolys.CheckOnClick = true;
            this.lstPolys.Location = new System.Drawing.Point(12, 12);
            this.lstPolys.Name = "lstPolys";
            this.lstPolys.Size = new System.Drawing.Size(260, 200);
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Location = new System.Drawing.Point(12, 222);
            this.btnOK.Name = "btnOK";
            this.btnOK.Text = "OK";
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(197, 222);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Text = "Άκυρο";
            // 
            // frmSelectPolys
            // 
            this.AcceptButton = this.btnOK;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(284, 257);
            this.Controls.Add(this.lstPolys);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "frmSelectPolys";
            this.Text = "Επιλογή γεωτεμαχίων";
            this.ResumeLayout(false);
        }
    }
}
