namespace KtimaDGM.UI
{
    /// <summary>
    /// Asks the text height of the redrawn codes and whether the PST_KAEK parcels that were found are deleted.
    /// </summary>
    public class frmComputeDgm : frmTextHeightChoice
    {
        public bool ReturnIfDelete => chkChoice.Checked;

        public frmComputeDgm()
            : base("Υπολογισμός DGM_PROP_FINAL", "chkDelete", "Διαγραφή των γεωτεμαχίων PST_KAEK που βρέθηκαν", 360)
        {
        }
    }
}
