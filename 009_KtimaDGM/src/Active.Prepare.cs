using System;
using Gssoft.Gscad.DatabaseServices;

namespace KtimaDGM
{
    public static partial class Active
    {
        /// <summary>
        /// Erases the proxy entities that are not on locked layers; returns (erased, on locked layers).
        /// </summary>
        public static (int, int) RemoveAllProxy()
        {
            throw new NotImplementedException("KTM_PrepareDwg");
        }

        /// <summary>
        /// Explodes a block reference and the references nested in it into the space; returns (exploded, on locked layers).
        /// </summary>
        public static (int, int) deepExplode(Database db, Transaction tr, BlockTableRecord space, BlockReference blockReference)
        {
            throw new NotImplementedException("KTM_PrepareDwg");
        }
    }
}
