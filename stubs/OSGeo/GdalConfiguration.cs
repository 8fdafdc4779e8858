// Stand-in for GdalConfiguration (the driver set-up that ships with the GDAL C# bindings, not served):
// P/Invoke over Debian's libgdal (libgdal.so.32), which finds its own data and drivers.
using System.Runtime.InteropServices;

namespace OSGeo.GDAL
{
    public static class GdalConfiguration
    {
        [DllImport("libgdal.so.32")] static extern void GDALAllRegister();
        [DllImport("libgdal.so.32")] static extern void OGRRegisterAll();

        /// <summary>Registers the raster drivers.</summary>
        public static void ConfigureGdal() => GDALAllRegister();

        /// <summary>Registers the vector drivers.</summary>
        public static void ConfigureOgr() => OGRRegisterAll();
    }
}
