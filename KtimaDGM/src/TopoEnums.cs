/*
 * Declares two enumerations: four topology type values and seven point layer values, whose names
 * have a non-ASCII prefix.
 */
namespace KtimaDGM
{
    public enum TopoTypeEnum
    {
        Topo,
        dgmPraksi,
        dgmDiorthosi,
        dgmDASika
    }
}

namespace KtimaDGM.Geometries
{
    public enum PointLayerEnum
    {
        σημείο_PST_KAEK,
        σημείο_DGM_PROP_FINAL,
        σημείο_TOPO_PROP,
        σημείο_BLD,
        σημείο_τομής,
        σημείο_DASIKA,
        σημείο_Rest
    }
}
