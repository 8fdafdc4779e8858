// Stand-in for the raster part of GDAL's C# bindings (OSGeo.GDAL, not served): a thin P/Invoke layer
// over Debian's libgdal (libgdal.so.32) with the members the project calls (SimpleValueGrid.FromGdalDataset).
using System;
using System.Runtime.InteropServices;
using System.Text;

namespace OSGeo.GDAL
{
    /// <summary>GDALAccess: C values.</summary>
    public enum Access { GA_ReadOnly = 0, GA_Update = 1 }

    /// <summary>GDALDataType: C values.</summary>
    public enum DataType
    {
        GDT_Unknown = 0, GDT_Byte = 1, GDT_UInt16 = 2, GDT_Int16 = 3, GDT_UInt32 = 4, GDT_Int32 = 5,
        GDT_Float32 = 6, GDT_Float64 = 7
    }

    /// <summary>GDALRWFlag: C values.</summary>
    public enum RWFlag { GF_Read = 0, GF_Write = 1 }

    internal static class GdalNative
    {
        private const string Lib = "libgdal.so.32";

        [DllImport(Lib)] public static extern void GDALAllRegister();
        [DllImport(Lib)] public static extern IntPtr GDALOpen(byte[] utf8Path, Access access);
        [DllImport(Lib)] public static extern void GDALClose(IntPtr dataset);
        [DllImport(Lib)] public static extern IntPtr GDALGetRasterBand(IntPtr dataset, int band);
        [DllImport(Lib)] public static extern int GDALGetRasterXSize(IntPtr dataset);
        [DllImport(Lib)] public static extern int GDALGetRasterYSize(IntPtr dataset);
        [DllImport(Lib)] public static extern int GDALGetRasterCount(IntPtr dataset);
        [DllImport(Lib)] public static extern int GDALGetGeoTransform(IntPtr dataset, [Out] double[] transform);
        [DllImport(Lib)] public static extern int GDALGetRasterBandXSize(IntPtr band);
        [DllImport(Lib)] public static extern int GDALGetRasterBandYSize(IntPtr band);
        [DllImport(Lib)] public static extern double GDALGetRasterNoDataValue(IntPtr band, out int success);
        [DllImport(Lib)]
        public static extern int GDALRasterIO(IntPtr band, RWFlag flag, int xOff, int yOff, int xSize, int ySize,
            [In, Out] double[] buffer, int bufXSize, int bufYSize, DataType bufType, int pixelSpace, int lineSpace);
        [DllImport(Lib)] public static extern void CPLSetConfigOption(byte[] key, byte[] value);
        [DllImport(Lib)] public static extern IntPtr CPLGetLastErrorMsg();

        public static byte[] Utf8(string s) => s == null ? null : Encoding.UTF8.GetBytes(s + "\0");

        public static string LastError()
        {
            IntPtr p = CPLGetLastErrorMsg();
            if (p == IntPtr.Zero) return "";
            int n = 0;
            while (Marshal.ReadByte(p, n) != 0) n++;
            var bytes = new byte[n];
            Marshal.Copy(p, bytes, 0, n);
            return Encoding.UTF8.GetString(bytes);
        }

        /// <summary>CPLErr: CE_None 0, CE_Debug 1, CE_Warning 2 are not failures.</summary>
        public static void Check(int cplErr)
        {
            if (cplErr >= 3) throw new ApplicationException(LastError());
        }
    }

    public static class Gdal
    {
        public static void AllRegister() => GdalNative.GDALAllRegister();

        public static void SetConfigOption(string key, string value) =>
            GdalNative.CPLSetConfigOption(GdalNative.Utf8(key), GdalNative.Utf8(value));

        /// <summary>Opens a raster; throws when GDAL cannot (as the bindings do with exceptions on).</summary>
        public static Dataset Open(string path, Access access)
        {
            IntPtr h = GdalNative.GDALOpen(GdalNative.Utf8(path), access);
            if (h == IntPtr.Zero)
            {
                string msg = GdalNative.LastError();
                throw new ApplicationException(msg.Length > 0 ? msg : "Could not open " + path);
            }
            return new Dataset(h);
        }
    }

    public class Dataset : IDisposable
    {
        private IntPtr _handle;

        internal Dataset(IntPtr handle) { _handle = handle; }

        internal IntPtr Handle
        {
            get
            {
                if (_handle == IntPtr.Zero) throw new ObjectDisposedException(nameof(Dataset));
                return _handle;
            }
        }

        public int RasterXSize => GdalNative.GDALGetRasterXSize(Handle);
        public int RasterYSize => GdalNative.GDALGetRasterYSize(Handle);
        public int RasterCount => GdalNative.GDALGetRasterCount(Handle);

        /// <summary>Band numbers start at 1; null when there is no such band.</summary>
        public Band GetRasterBand(int number)
        {
            IntPtr b = GdalNative.GDALGetRasterBand(Handle, number);
            return b == IntPtr.Zero ? null : new Band(b, this);
        }

        /// <summary>Fills the six geotransform coefficients (GDAL gives 0,1,0,0,0,1 when there is none).</summary>
        public void GetGeoTransform(double[] transform)
        {
            GdalNative.GDALGetGeoTransform(Handle, transform);
        }

        public void Dispose()
        {
            if (_handle != IntPtr.Zero)
            {
                GdalNative.GDALClose(_handle);
                _handle = IntPtr.Zero;
            }
            GC.SuppressFinalize(this);
        }

        ~Dataset() { Dispose(); }
    }

    public class Band
    {
        private readonly IntPtr _handle;
        private readonly Dataset _owner; // keeps the dataset open while the band is in use

        internal Band(IntPtr handle, Dataset owner) { _handle = handle; _owner = owner; }

        public int XSize => GdalNative.GDALGetRasterBandXSize(_handle);
        public int YSize => GdalNative.GDALGetRasterBandYSize(_handle);

        public void GetNoDataValue(out double value, out int hasValue)
        {
            value = GdalNative.GDALGetRasterNoDataValue(_handle, out hasValue);
        }

        /// <summary>Reads a window into a row-major buffer of doubles (GF_Read, GDT_Float64).</summary>
        public void ReadRaster(int xOff, int yOff, int xSize, int ySize, double[] buffer, int bufXSize, int bufYSize,
            int pixelSpace, int lineSpace)
        {
            // Returns nothing, whereas the bindings' ReadRaster returns the CPLErr. Here a
            // CE_Failure or CE_Fatal throws an ApplicationException with GDAL's last message, and
            // a warning passes silently.
            GdalNative.Check(GdalNative.GDALRasterIO(_handle, RWFlag.GF_Read, xOff, yOff, xSize, ySize, buffer,
                bufXSize, bufYSize, DataType.GDT_Float64, pixelSpace, lineSpace));
        }
    }
}
