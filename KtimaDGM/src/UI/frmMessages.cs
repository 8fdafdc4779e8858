/*
 * Shows the errors of a diagram check in a list whose rows match the errors list index by index,
 * and calls ToMarkLayer on an error when its row is selected. The topo type, location flag,
 * tolerance type and exclusions are kept from the first check. CheckAgain rereads the layer
 * classes and runs Commands.CheckErrorPhase1. Only if that returns 0 does it run
 * Commands.CheckErrors, replacing errors and refilling the list.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using KtimaDGM.Properties;

namespace KtimaDGM.UI
{
    /// <summary>
    /// Lists the errors of a diagram check; selecting one marks it in the drawing; "Νέος έλεγχος" checks the
    /// drawing again with the same type, tolerance and exclusions.
    /// </summary>
    public class frmMessages : Form
    {
        private List<Error> errors;
        private List<KthmClass> classes;
        private readonly TopoTypeEnum topoType;
        private readonly bool isAtKtima;
        private readonly string tolerType;
        private readonly List<string> excludedMessages;

        private System.ComponentModel.IContainer components = null;
        private ListBox lstMessages;
        private Button btnCheckAgain;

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
            ShowErrors();
        }

        private void ShowErrors()
        {
            lstMessages.Items.Clear();
            // Only leading line breaks are cut for display, so "\nText" shows as "Text". The row
            // order equals the errors order, which the selection handler relies on.
            foreach (var error in errors)
                lstMessages.Items.Add(error.Message.TrimStart('\n'));
        }

        /// <summary>
        /// Reads the layer classes again from the drawing and lists the errors the check finds now
        /// (the tolerance is the last one entered, Settings.ToleranceValue, or the automatic ones).
        /// </summary>
        internal void CheckAgain()
        {
            // The form stays open over the drawing, so the check reads it with the document
            // locked.
            using (Active.Document.LockDocument())
            {
                try
                {
                    classes = Commands.GetKthmClasses();
                }
                catch (KthmClass.InvalidPolygonException ex)
                {
                    MessageBox.Show(ex.Message, "Alert", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    // On an invalid polygon, the previous classes and errors stay as they were.
                    return;
                }
                if (Commands.CheckErrorPhase1(classes) != 0)
                {
                    // With phase-one errors, the list is emptied and the details are left to the
                    // command line.
                    errors = new List<Error>();
                    ShowErrors();
                    MessageBox.Show("Παρουσιάστηκαν σφάλματα. Ελέξτε το παράθυρο μηνυμάτων του AutoCAD για αναλυτική περιγραφή", "",
                        MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }
                // The tolerance is read from the settings at each check, so a value saved since
                // the form opened is used.
                errors = Commands.CheckErrors(new DwgType(topoType, classes), isAtKtima, tolerType,
                    Settings.Default.ToleranceValue, excludedMessages);
            }
            ShowErrors();
        }

        private void btnCheckAgain_Click(object sender, EventArgs e)
        {
            CheckAgain();
            if (errors.Count == 0)
                MessageBox.Show("Δεν βρέθηκαν προβλήματα", "", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        private void lstMessages_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Clearing the list leaves no selection (index -1), which is skipped.
            if (lstMessages.SelectedIndex < 0) return;
            var error = errors[lstMessages.SelectedIndex];
            // IsMarked keeps a repeated selection of the same row from marking it again.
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

        /// <summary>
        /// The Fill list is added before the Bottom-docked button. The button therefore takes its
        /// strip first and the list fills the rest.
        /// </summary>
        private void InitializeComponent()
        {
            this.lstMessages = new System.Windows.Forms.ListBox();
            this.btnCheckAgain = new System.Windows.Forms.Button();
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
            // btnCheckAgain
            // 
            this.btnCheckAgain.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.btnCheckAgain.Name = "btnCheckAgain";
            this.btnCheckAgain.TabIndex = 1;
            this.btnCheckAgain.Text = "Νέος έλεγχος";
            this.btnCheckAgain.Click += new System.EventHandler(this.btnCheckAgain_Click);
            // 
            // frmMessages
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(520, 300);
            this.Controls.Add(this.lstMessages);
            this.Controls.Add(this.btnCheckAgain);
            this.Name = "frmMessages";
            this.Text = "Μηνύματα ελέγχου";
            this.TopMost = true;
            this.ResumeLayout(false);
        }
    }
}
