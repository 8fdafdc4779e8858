namespace KtimaDGM.Utils.PdfSign
{
    partial class FrmPdfSign
    {
        private System.ComponentModel.IContainer components = null;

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
            this.components = new System.ComponentModel.Container();
            this.cmbCert = new System.Windows.Forms.ComboBox();
            this.lblChooseCert = new System.Windows.Forms.Label();
            this.lblCertStore = new System.Windows.Forms.Label();
            this.cmbStore = new System.Windows.Forms.ComboBox();
            this.grbCert = new System.Windows.Forms.GroupBox();
            this.btnRefreshStores = new System.Windows.Forms.Button();
            this.lblTimeStampServer = new System.Windows.Forms.Label();
            this.txbTimeStampServer = new System.Windows.Forms.TextBox();
            this.ckbUseTimeStampServer = new System.Windows.Forms.CheckBox();
            this.lblSaveFolder = new System.Windows.Forms.Label();
            this.txbSaveFile = new System.Windows.Forms.TextBox();
            this.btnChangeFolder = new System.Windows.Forms.Button();
            this.grbSaveDetails = new System.Windows.Forms.GroupBox();
            this.toolTip = new System.Windows.Forms.ToolTip(this.components);
            this.btnSignDocument = new System.Windows.Forms.Button();
            this.grbPdfDetails = new System.Windows.Forms.GroupBox();
            this.ckbShowSign = new System.Windows.Forms.CheckBox();
            this.btnSignPlacement = new System.Windows.Forms.Button();
            this.grbCert.SuspendLayout();
            this.grbSaveDetails.SuspendLayout();
            this.grbPdfDetails.SuspendLayout();
            this.SuspendLayout();
            // 
            // cmbCert
            // 
            this.cmbCert.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbCert.FormattingEnabled = true;
            this.cmbCert.Location = new System.Drawing.Point(71, 59);
            this.cmbCert.Margin = new System.Windows.Forms.Padding(2);
            this.cmbCert.Name = "cmbCert";
            this.cmbCert.Size = new System.Drawing.Size(157, 21);
            this.cmbCert.TabIndex = 0;
            // 
            // lblChooseCert
            // 
            this.lblChooseCert.AutoSize = true;
            this.lblChooseCert.Location = new System.Drawing.Point(4, 61);
            this.lblChooseCert.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.lblChooseCert.Name = "lblChooseCert";
            this.lblChooseCert.Size = new System.Drawing.Size(56, 13);
            this.lblChooseCert.TabIndex = 1;
            this.lblChooseCert.Text = "Ονομασία";
            // 
            // lblCertStore
            // 
            this.lblCertStore.AutoSize = true;
            this.lblCertStore.Location = new System.Drawing.Point(4, 26);
            this.lblCertStore.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.lblCertStore.Name = "lblCertStore";
            this.lblCertStore.Size = new System.Drawing.Size(60, 13);
            this.lblCertStore.TabIndex = 3;
            this.lblCertStore.Text = "Τοποθεσία";
            // 
            // cmbStore
            // 
            this.cmbStore.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbStore.FormattingEnabled = true;
            this.cmbStore.Location = new System.Drawing.Point(71, 24);
            this.cmbStore.Margin = new System.Windows.Forms.Padding(2);
            this.cmbStore.Name = "cmbStore";
            this.cmbStore.Size = new System.Drawing.Size(157, 21);
            this.cmbStore.TabIndex = 2;
            // 
            // grbCert
            // 
            this.grbCert.Controls.Add(this.btnRefreshStores);
            this.grbCert.Controls.Add(this.lblTimeStampServer);
            this.grbCert.Controls.Add(this.lblChooseCert);
            this.grbCert.Controls.Add(this.txbTimeStampServer);
            this.grbCert.Controls.Add(this.ckbUseTimeStampServer);
            this.grbCert.Controls.Add(this.lblCertStore);
            this.grbCert.Controls.Add(this.cmbCert);
            this.grbCert.Controls.Add(this.cmbStore);
            this.grbCert.Location = new System.Drawing.Point(8, 8);
            this.grbCert.Margin = new System.Windows.Forms.Padding(2);
            this.grbCert.Name = "grbCert";
            this.grbCert.Padding = new System.Windows.Forms.Padding(2);
            this.grbCert.Size = new System.Drawing.Size(361, 135);
            this.grbCert.TabIndex = 4;
            this.grbCert.TabStop = false;
            this.grbCert.Text = "Στοιχεία πιστοποιητικού";
            // 
            // btnRefreshStores
            // 
            this.btnRefreshStores.Location = new System.Drawing.Point(231, 23);
            this.btnRefreshStores.Margin = new System.Windows.Forms.Padding(2);
            this.btnRefreshStores.Name = "btnRefreshStores";
            this.btnRefreshStores.Size = new System.Drawing.Size(71, 21);
            this.btnRefreshStores.TabIndex = 16;
            this.btnRefreshStores.Text = "Ανανέωση";
            this.btnRefreshStores.UseVisualStyleBackColor = true;
            this.btnRefreshStores.Click += new System.EventHandler(this.BtnRefreshStores_Click);
            // 
            // lblTimeStampServer
            // 
            this.lblTimeStampServer.AutoSize = true;
            this.lblTimeStampServer.Location = new System.Drawing.Point(6, 115);
            this.lblTimeStampServer.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.lblTimeStampServer.Name = "lblTimeStampServer";
            this.lblTimeStampServer.Size = new System.Drawing.Size(63, 13);
            this.lblTimeStampServer.TabIndex = 15;
            this.lblTimeStampServer.Text = "Server URL";
            this.lblTimeStampServer.Visible = false;
            // 
            // txbTimeStampServer
            // 
            this.txbTimeStampServer.Location = new System.Drawing.Point(71, 113);
            this.txbTimeStampServer.Margin = new System.Windows.Forms.Padding(2);
            this.txbTimeStampServer.Name = "txbTimeStampServer";
            this.txbTimeStampServer.Size = new System.Drawing.Size(267, 20);
            this.txbTimeStampServer.TabIndex = 14;
            this.txbTimeStampServer.Visible = false;
            // 
            // ckbUseTimeStampServer
            // 
            this.ckbUseTimeStampServer.AutoSize = true;
            this.ckbUseTimeStampServer.Location = new System.Drawing.Point(9, 94);
            this.ckbUseTimeStampServer.Margin = new System.Windows.Forms.Padding(2);
            this.ckbUseTimeStampServer.Name = "ckbUseTimeStampServer";
            this.ckbUseTimeStampServer.Size = new System.Drawing.Size(147, 17);
            this.ckbUseTimeStampServer.TabIndex = 13;
            this.ckbUseTimeStampServer.Text = "Χρήση χρονοσφραγίδας";
            this.ckbUseTimeStampServer.UseVisualStyleBackColor = true;
            this.ckbUseTimeStampServer.Visible = false;
            // 
            // lblSaveFolder
            // 
            this.lblSaveFolder.AutoSize = true;
            this.lblSaveFolder.Location = new System.Drawing.Point(4, 21);
            this.lblSaveFolder.Margin = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.lblSaveFolder.Name = "lblSaveFolder";
            this.lblSaveFolder.Size = new System.Drawing.Size(101, 13);
            this.lblSaveFolder.TabIndex = 5;
            this.lblSaveFolder.Text = "Αρχείο υπογραφής";
            // 
            // txbSaveFile
            // 
            this.txbSaveFile.Location = new System.Drawing.Point(109, 19);
            this.txbSaveFile.Margin = new System.Windows.Forms.Padding(2);
            this.txbSaveFile.Name = "txbSaveFile";
            this.txbSaveFile.ReadOnly = true;
            this.txbSaveFile.Size = new System.Drawing.Size(332, 20);
            this.txbSaveFile.TabIndex = 6;
            // 
            // btnChangeFolder
            // 
            this.btnChangeFolder.Location = new System.Drawing.Point(444, 17);
            this.btnChangeFolder.Margin = new System.Windows.Forms.Padding(2);
            this.btnChangeFolder.Name = "btnChangeFolder";
            this.btnChangeFolder.Size = new System.Drawing.Size(65, 21);
            this.btnChangeFolder.TabIndex = 7;
            this.btnChangeFolder.Text = "Αλλαγή";
            this.btnChangeFolder.UseVisualStyleBackColor = true;
            this.btnChangeFolder.Click += new System.EventHandler(this.BtnChangeFolder_Click);
            // 
            // grbSaveDetails
            // 
            this.grbSaveDetails.Controls.Add(this.lblSaveFolder);
            this.grbSaveDetails.Controls.Add(this.txbSaveFile);
            this.grbSaveDetails.Controls.Add(this.btnChangeFolder);
            this.grbSaveDetails.Location = new System.Drawing.Point(8, 171);
            this.grbSaveDetails.Margin = new System.Windows.Forms.Padding(2);
            this.grbSaveDetails.Name = "grbSaveDetails";
            this.grbSaveDetails.Padding = new System.Windows.Forms.Padding(2);
            this.grbSaveDetails.Size = new System.Drawing.Size(513, 54);
            this.grbSaveDetails.TabIndex = 10;
            this.grbSaveDetails.TabStop = false;
            this.grbSaveDetails.Text = "Στοιχεία αποθήκευσης";
            // 
            // btnSignDocument
            // 
            this.btnSignDocument.Location = new System.Drawing.Point(340, 267);
            this.btnSignDocument.Margin = new System.Windows.Forms.Padding(2);
            this.btnSignDocument.Name = "btnSignDocument";
            this.btnSignDocument.Size = new System.Drawing.Size(102, 37);
            this.btnSignDocument.TabIndex = 11;
            this.btnSignDocument.Text = "Υπογραφή αρχείου";
            this.btnSignDocument.UseVisualStyleBackColor = true;
            this.btnSignDocument.Click += new System.EventHandler(this.BtnSignDocument_Click);
            // 
            // grbPdfDetails
            // 
            this.grbPdfDetails.Controls.Add(this.ckbShowSign);
            this.grbPdfDetails.Location = new System.Drawing.Point(8, 254);
            this.grbPdfDetails.Margin = new System.Windows.Forms.Padding(2);
            this.grbPdfDetails.Name = "grbPdfDetails";
            this.grbPdfDetails.Padding = new System.Windows.Forms.Padding(2);
            this.grbPdfDetails.Size = new System.Drawing.Size(313, 52);
            this.grbPdfDetails.TabIndex = 12;
            this.grbPdfDetails.TabStop = false;
            this.grbPdfDetails.Text = "Στοιχεία εμφάνισης";
            // 
            // ckbShowSign
            // 
            this.ckbShowSign.AutoSize = true;
            this.ckbShowSign.Checked = true;
            this.ckbShowSign.CheckState = System.Windows.Forms.CheckState.Checked;
            this.ckbShowSign.Location = new System.Drawing.Point(7, 23);
            this.ckbShowSign.Margin = new System.Windows.Forms.Padding(2);
            this.ckbShowSign.Name = "ckbShowSign";
            this.ckbShowSign.RightToLeft = System.Windows.Forms.RightToLeft.No;
            this.ckbShowSign.Size = new System.Drawing.Size(171, 17);
            this.ckbShowSign.TabIndex = 1;
            this.ckbShowSign.Text = "Εμφάνιση πεδίου υπογραφής";
            this.ckbShowSign.UseVisualStyleBackColor = true;
            // 
            // btnSignPlacement
            // 
            this.btnSignPlacement.Location = new System.Drawing.Point(374, 12);
            this.btnSignPlacement.Name = "btnSignPlacement";
            this.btnSignPlacement.Size = new System.Drawing.Size(75, 41);
            this.btnSignPlacement.TabIndex = 13;
            this.btnSignPlacement.Text = "Θέση υπογραφής";
            this.btnSignPlacement.UseVisualStyleBackColor = true;
            this.btnSignPlacement.Click += new System.EventHandler(this.BtnSelectSignRectangle_Click);
            // 
            // FrmPdfSign
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(529, 322);
            this.Controls.Add(this.btnSignPlacement);
            this.Controls.Add(this.grbPdfDetails);
            this.Controls.Add(this.btnSignDocument);
            this.Controls.Add(this.grbSaveDetails);
            this.Controls.Add(this.grbCert);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.Margin = new System.Windows.Forms.Padding(2);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FrmPdfSign";
            this.Text = "Ψηφιακή Υπογραφή {0}";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FrmPdfSign_FormClosing);
            this.grbCert.ResumeLayout(false);
            this.grbCert.PerformLayout();
            this.grbSaveDetails.ResumeLayout(false);
            this.grbSaveDetails.PerformLayout();
            this.grbPdfDetails.ResumeLayout(false);
            this.grbPdfDetails.PerformLayout();
            this.ResumeLayout(false);

        }

        private System.Windows.Forms.ComboBox cmbCert;
        private System.Windows.Forms.Label lblChooseCert;
        private System.Windows.Forms.Label lblCertStore;
        private System.Windows.Forms.ComboBox cmbStore;
        private System.Windows.Forms.GroupBox grbCert;
        private System.Windows.Forms.Label lblSaveFolder;
        private System.Windows.Forms.TextBox txbSaveFile;
        private System.Windows.Forms.Button btnChangeFolder;
        private System.Windows.Forms.GroupBox grbSaveDetails;
        private System.Windows.Forms.ToolTip toolTip;
        private System.Windows.Forms.Button btnSignDocument;
        private System.Windows.Forms.GroupBox grbPdfDetails;
        private System.Windows.Forms.CheckBox ckbShowSign;
        private System.Windows.Forms.CheckBox ckbUseTimeStampServer;
        private System.Windows.Forms.TextBox txbTimeStampServer;
        private System.Windows.Forms.Label lblTimeStampServer;
        private System.Windows.Forms.Button btnRefreshStores;
        private System.Windows.Forms.Button btnSignPlacement;
    }
}
