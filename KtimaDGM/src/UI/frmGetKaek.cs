namespace KtimaDGM.UI
{
    /// <summary>
    /// Asks the text height of the parcels' codes and, for a closed search area, whether to crop the parcels to it.
    /// </summary>
    public class frmGetKaek : frmTextHeightChoice
    {
        public bool ReturnIfCrop => chkChoice.Checked;

        public frmGetKaek(bool isClosed)
            : base("Αναζήτηση ΚΑΕΚ", "chkCrop", "Αποκοπή στην περιοχή αναζήτησης", 230)
        {
            chkChoice.Enabled = isClosed;
        }
    }
}
