using System;
using System.Collections.Generic;
using System.Windows.Forms;
using KtimaDGM.Classes;

namespace KtimaDGM.UI
{
    /// <summary>
    /// The panel of KTM_CreateAreas: the user marks the parcels and the AREA_A and AREA_D parts are drawn.
    /// </summary>
    public class frmAreasPanel : Form
    {
        /// <summary>
        /// The type ("TypeA" or "TypeD") given to a part that both the old and the new parcels claim (Area.AreaTypeEnum).
        /// </summary>
        public static string checkedArea = "TypeA";

        public frmAreasPanel(List<Obdevik> pst, List<Obdevik> final, double toler)
        {
            throw new NotImplementedException("KTM_CreateAreas");
        }
    }
}
