/*
 * Lets the user pick a certificate from a store and sign one or more PDFs, each given as an
 * input/output pair in a two-column array. Choosing a store reloads its certificates, and the
 * certificate selection enables or disables the sign button. Saved indices and options come from
 * Settings at construction and are written back on closing. With one row the output path is
 * editable and the placement button is hidden; with several rows the save box is hidden. Signing
 * runs GeoPdfSigner per row and closes with OK, or with Cancel at the first failure.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Security;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Windows.Forms;
using KtimaDGM.Properties;
using Utils.PdfSign;

namespace KtimaDGM.Utils.PdfSign
{
    public partial class FrmPdfSign : Form
    {
        

        private readonly string _pdfFile;
        private readonly string _saveFile;
        public bool returnOK = true;

        /// <summary>
        /// Each row is one file: column 0 is the input PDF and column 1 the output path. Length
        /// counts every cell, so Length == 2 means exactly one row.
        /// </summary>
        private readonly string[,] _filesToSign;

        /// <summary>
        /// Null means the signer's default placement is used.
        /// </summary>
        private MyRectangle _signatureMyRectangle = null;

        /// <summary>
        /// Null when nothing is selected; ValidateSignButton relies on this.
        /// </summary>
        private X509Certificate2 Certificate => cmbCert.SelectedItem as X509Certificate2;

        public FrmPdfSign(string[,] filesToSign)
        {
            InitializeComponent();
            _filesToSign = filesToSign;
            // Row 0 must exist. Its input fills the title's {0} and is shown in FrmMagickNet, and
            // its output seeds the save box.
            _pdfFile = filesToSign[0, 0];
            _saveFile = filesToSign[0, 1];
            Text = string.Format(Text, Path.GetFileName(_pdfFile));
            InitializeComboBoxes();
            InitializeSaveFolderTextBox(_filesToSign.Length);
            InitializeTimeStampComponents();
            // Must come after InitializeTimeStampComponents, which clears this checkbox; otherwise
            // the saved choice would be overwritten.
            ckbShowSign.Checked = Settings.Default.PdfSignShowField;
        }

        private void InitializeComboBoxes()
        {
            // Handlers are attached before binding, so the store that binding selects loads its
            // certificates into cmbCert before cmbCert's count is checked below.
            cmbStore.SelectedIndexChanged += CmbStore_SelectedIndexChanged;
            cmbCert.DisplayMember = "Subject";
            cmbCert.Format += CmbCert_Format;
            cmbCert.SelectedIndexChanged += CmbCert_SelectedIndexChanged;
            cmbStore.DataSource = CertManager.GetCertStores();
            cmbStore.DisplayMember = "Name";
            // A saved index is applied only when it is in range. For example, index 3 with three
            // stores is ignored and the selection made by binding stays.
            if (cmbStore.Items.Count > 0 && cmbStore.Items.Count > Settings.Default.PdfSignStoreIndex)
            {
                cmbStore.SelectedIndex = Settings.Default.PdfSignStoreIndex;
            }
            if (cmbCert.Items.Count > 0 && cmbCert.Items.Count > Settings.Default.PdfSignCertIndex)
            {
                cmbCert.SelectedIndex = Settings.Default.PdfSignCertIndex;
            }
        }

        private void InitializeSaveFolderTextBox(int arrayCount)
        {
            // Two cells means one row, so the output path can be edited. Otherwise each row keeps
            // its own output.
            if (arrayCount == 2)
            {
                txbSaveFile.TextChanged += TxbSaveFolder_TextChanged;
                txbSaveFile.Text = _saveFile;
                btnSignPlacement.Visible = false;
            }
            else
            {
                grbSaveDetails.Visible = false;

            }
        }

        private void InitializeTimeStampComponents()
        {
            ckbUseTimeStampServer.CheckStateChanged += CkbUseTimeStampServer_CheckStateChanged;
            ckbShowSign.Checked = false;
            txbTimeStampServer.Enabled = false;
            txbTimeStampServer.Text = Settings.Default.PdfSignTimeServer;
        }

        private void CkbUseTimeStampServer_CheckStateChanged(object sender, EventArgs e)
        {
            var c = (CheckBox) sender;
            txbTimeStampServer.Enabled = c.Checked;
        }

        private void CmbCert_Format(object sender, ListControlConvertEventArgs e)
        {
            // Drops the CN= prefix and any leading or trailing commas, e.g. "CN=Signer, O=Org" is
            // shown as "Signer, O=Org".
            e.Value =  ((string) e.Value).Replace("CN=", "").Trim(',');
        }

        private void CmbStore_SelectedIndexChanged(object sender, EventArgs e)
        {
            cmbCert.DataSource = CertManager.GetCerts((X509Store) cmbStore.SelectedItem);
            // For an empty store the button state is refreshed here directly, so the sign button
            // ends up disabled.
            if (cmbCert.Items.Count == 0)
            {
                ValidateSignButton();
            }
        }

        private void CmbCert_SelectedIndexChanged(object sender, EventArgs e)
        {
           ValidateSignButton();
        }

        private void BtnRefreshStores_Click(object sender, EventArgs e)
        {
            var indexSel = cmbStore.SelectedIndex;
            cmbStore.DataSource = CertManager.GetCertStores();
            // Index 0 needs no restoring, since rebinding selects the first store. The certificate
            // list is then reloaded for the chosen store.
            if (indexSel > 0)
            {
                cmbStore.SelectedIndex = indexSel;
            }
            cmbCert.DataSource = CertManager.GetCerts((X509Store)cmbStore.SelectedItem);
            
        }
        private  void BtnChangeFolder_Click(object sender, EventArgs e)
        {
            // CheckFileExists is off, so a new file name can be typed as the output.
            var openFile = new OpenFileDialog
            {
                Title = "Επιλογή φακέλου για αποθήκευση",
                Filter = "PDF (*.pdf)|*.pdf",
                InitialDirectory = Path.GetDirectoryName(_saveFile),
                Multiselect = false,
                CheckFileExists = false,
                AddExtension = true
            };
            if (openFile.ShowDialog() != System.Windows.Forms.DialogResult.OK) return;
            txbSaveFile.Text = openFile.FileName;
        }


        private void BtnSignDocument_Click(object sender, EventArgs e)
        {
            var isShowFieldEnable =  ckbShowSign.Checked;
            var timeStampServer = ckbUseTimeStampServer.Checked ? txbTimeStampServer.Text.Trim() : string.Empty;
           
            for (int i = 0; i < _filesToSign.GetLength(0); i++)
            {
                var file = _filesToSign[i, 0];
                var save = _filesToSign[i, 1];
                // In single-file mode the edited save box overrides the array's output path.
                if (_filesToSign.Length == 2)
                {
                    save = txbSaveFile.Text.Trim();
                }
                try
                {
                    var pdfSigner = new GeoPdfSigner(file, save, Certificate, isShowFieldEnable, timeStampServer);
                    // Files whose directory path contains "Hash" are signed at the default
                    // position, ignoring any chosen rectangle.
                    if (Path.GetDirectoryName(file).Contains("Hash"))
                    {
                        pdfSigner.Sign();
                    }
                    else
                    {
                        if (_signatureMyRectangle == null)
                        {
                            pdfSigner.Sign();
                        }
                        else
                        {
                            pdfSigner.Sign(_signatureMyRectangle);
                        }
                    }

                    // The output path is shown if the file exists, and the file is then opened
                    // through the shell either way.
                    if (File.Exists(save.Trim()))
                    {
                        System.Windows.Forms.MessageBox.Show(save);
                    }
                    using (var p = new Process
                    {
                        StartInfo =
                        {
                            UseShellExecute = true,
                            // Mono hands no document to the desktop's viewer itself: there xdg-open opens it
                            FileName = Environment.OSVersion.Platform == PlatformID.Unix ? "xdg-open" : save,
                            Arguments = Environment.OSVersion.Platform == PlatformID.Unix ? "\"" + save.Trim().Replace('\\', '/') + "\"" : save.Trim()
                        }
                    })
                    {
                        p.Start();
                    }
                }
                catch (Exception exception)
                {
                    // The first failure reports the message, two levels of inner messages and the
                    // stack trace, then closes with Cancel, so later rows are not signed.
                    System.Windows.Forms.MessageBox.Show(exception.Message + "\n\n" + exception.InnerException?.Message+ "\n\n" + exception.InnerException?.InnerException?.Message+ "\n\n" + exception.StackTrace);
                    DialogResult = System.Windows.Forms.DialogResult.Cancel;
                    Close();
                    return;
                }
                
            }
            DialogResult = System.Windows.Forms.DialogResult.OK;
            Close();
        }

        private void BtnSelectSignRectangle_Click(object sender, EventArgs e)
        {
            // Cleared first so that a cancelled selection falls back to the default placement.
            _signatureMyRectangle = null;
            var frm = new FrmMagickNet(_pdfFile);
            if (frm.ShowDialog() != DialogResult.OK)
            {
                return;
            }
            _signatureMyRectangle = frm.SignatureRectangle;
        }

        private void FrmPdfSign_FormClosing(object sender, FormClosingEventArgs e)
        {
            // A -1 selection is stored as 0; the constructor reads these values back the next time
            // the form opens.
            Settings.Default.PdfSignCertIndex = cmbCert.SelectedIndex < 0 ? 0 : cmbCert.SelectedIndex;
            Settings.Default.PdfSignStoreIndex = cmbStore.SelectedIndex < 0 ? 0 : cmbStore.SelectedIndex;
            Settings.Default.PdfSignShowField = ckbShowSign.Checked;
            Settings.Default.PdfSignTimeServer = txbTimeStampServer.Text.Trim();
            Settings.Default.Save();
        }

        private void TxbSaveFolder_TextChanged(object sender, EventArgs e)
        {
            ValidateSignButton();
        }

        private void ValidateSignButton()
        {
            // Only a selected certificate is required; the save path is not checked.
            btnSignDocument.Enabled = Certificate != null;
        }

        /// <summary>
        /// Maps an exception to a Greek message by matching English text in IOException and
        /// CryptographicException messages, naming the first row's files. Any other exception type
        /// gets the generic message.
        /// </summary>
        private string DetermineExceptionMessage(Exception exception)
        {
            var defaultMessage = "Σφάλμα κατά την υπογραφή του αρχείου";
            if (exception is IOException ioException)
            {
                if (ioException.Message.Contains("used by another process"))
                {
                    return $"To αρχείο {Path.GetFileName(_saveFile)} είναι ανοικτό σε άλλη εφαρμογή.\n" +
                           $"Κλείστε το αρχείο και προσπαθήστε ξανά.";
                }
                if (ioException.Message.Contains("Unable to find the specified file"))
                {
                    return $"Δεν βρέθηκε το αρχείο {_pdfFile}";
                }
                return $"Αδυναμία στη δημιουργία του αρχείου {_saveFile}";
            }
            if (exception is CryptographicException cryptographicException)
            {
                if (cryptographicException.InnerException?.Message.Contains("Could not create SSL/TLS secure channel") == true)
                {
                    return $"Αποτυχία επιβεβαίωσης πιστοποιητικού με διακομιστή χρονοσφραγίδας.";
                }
                return cryptographicException.Message+"\n"+cryptographicException.InnerException?.Message;
            }
            

            return defaultMessage;
        }
    }
}
