using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace KtimaDGM.UI
{
    /// <summary>
    /// Lists the errors of a diagram check; selecting one marks it in the drawing.
    /// </summary>
    public class frmMessages : Form
    {
        private readonly List<Error> errors;
        private readonly List<KthmClass> classes;
        private readonly TopoTypeEnum topoType;
        private readonly bool isAtKtima;
        private readonly string tolerType;
        private readonly List<string> excludedMessages;

        private System.ComponentModel.IContainer components = null;
        private ListBox lstMessages;

        public frmMessages(List<Error> errors, List<KthmClass> classes, TopoTypeEnum topoType, bool isAtKtima,
            string tolerType, List<string> excludedMessages)
        {
            InitializeComponent();
            this.errors = errors;
            this.classes = classes;
            this.topoType = topoType;
            this.isAtKtima = isAtKtima;
            this.tolerType = tolerType;
            this.excludedMessages = excludedMessages;
            foreach (var error in errors)
                lstMessages.Items.Add(error.Message.TrimStart('\n'));
        }

        private void lstMessages_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (lstMessages.SelectedIndex < 0) return;
            var error = errors[lstMessages.SelectedIndex];
            if (!error.IsMarked)
                error.ToMarkLayer();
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
            this.lstMessages = new System.Windows.Forms.ListBox();
            this.SuspendLayout();
            // 
            // lstMessages
            // 
            this.lstMessages.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lstMessages.FormattingEnabled = true;
            this.lstMessages.HorizontalScrollbar = true;
            this.lstMessages.Name = "lstMessages";
            this.lstMessages.TabIndex = 0;
            this.lstMessages.SelectedIndexChanged += new System.EventHandler(this.lstMessages_SelectedIndexChanged);
            // 
            // frmMessages
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(520, 300);
            this.Controls.Add(this.lstMessages);
            this.Name = "frmMessages";
            this.Text = "Μηνύματα ελέγχου";
            this.TopMost = true;
            this.ResumeLayout(false);
        }
    }
}
