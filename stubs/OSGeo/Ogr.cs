// Stand-in for the OGR part of the GDAL C# bindings (OSGeo.OGR, not served): a thin P/Invoke layer over
// Debian's libgdal (libgdal.so.32) with the members ShapefileWriter calls. Enum values are GDAL's C values.
using System;
using System.Runtime.InteropServices;
using System.Text;

namespace OSGeo.OGR
{
    /// <summary>
    /// Only these five of GDAL's geometry types are declared. Others, such as wkbUnknown (0),
    /// wkbMultiPoint (4) and wkbGeometryCollection (7), are not.
    /// </summary>
    public enum wkbGeometryType
    {
        wkbPoint = 1,
        wkbLineString = 2,
        wkbPolygon = 3,
        wkbMultiLineString = 5,
        wkbMultiPolygon = 6,
    }

    /// <summary>
    /// Only four field types are declared. OFTDate (9) and OFTInteger64 (12), among others in GDAL,
    /// are not.
    /// </summary>
    public enum FieldType
    {
        OFTInteger = 0,
        OFTReal = 2,
        OFTString = 4,
        OFTDateTime = 11,
    }

    internal static class OgrNative
    {
        const string Lib = "libgdal.so.32";

        [DllImport(Lib)] internal static extern void OGRRegisterAll();
        [DllImport(Lib)] internal static extern IntPtr OGRGetDriverByName(byte[] name);
        [DllImport(Lib)] internal static extern IntPtr OGR_Dr_CreateDataSource(IntPtr driver, byte[] name, IntPtr options);
        [DllImport(Lib)] internal static extern IntPtr OGR_DS_CreateLayer(IntPtr ds, byte[] name, IntPtr srs, int geometryType, IntPtr options);
        [DllImport(Lib)] internal static extern void OGR_DS_Destroy(IntPtr ds);
        [DllImport(Lib)] internal static extern int OGR_L_CreateField(IntPtr layer, IntPtr field, int approxOk);
        [DllImport(Lib)] internal static extern IntPtr OGR_L_GetLayerDefn(IntPtr layer);
        [DllImport(Lib)] internal static extern int OGR_L_CreateFeature(IntPtr layer, IntPtr feature);
        [DllImport(Lib)] internal static extern IntPtr OGR_Fld_Create(byte[] name, int type);
        [DllImport(Lib)] internal static extern void OGR_Fld_Destroy(IntPtr field);
        [DllImport(Lib)] internal static extern IntPtr OGR_F_Create(IntPtr defn);
        [DllImport(Lib)] internal static extern void OGR_F_Destroy(IntPtr feature);
        [DllImport(Lib)] internal static extern void OGR_F_SetFieldString(IntPtr feature, int i, byte[] value);
        [DllImport(Lib)] internal static extern void OGR_F_SetFieldInteger(IntPtr feature, int i, int value);
        [DllImport(Lib)] internal static extern void OGR_F_SetFieldDouble(IntPtr feature, int i, double value);
        [DllImport(Lib)] internal static extern void OGR_F_SetFieldDateTimeEx(IntPtr feature, int i, int year, int month, int day, int hour, int minute, float second, int tzFlag);
        [DllImport(Lib)] internal static extern int OGR_F_SetGeometry(IntPtr feature, IntPtr geometry);
        [DllImport(Lib)] internal static extern int OGR_G_CreateFromWkt(ref IntPtr wkt, IntPtr srs, out IntPtr geometry);
        [DllImport(Lib)] internal static extern void OGR_G_DestroyGeometry(IntPtr geometry);
        [DllImport(Lib)] internal static extern IntPtr CPLGetLastErrorMsg();

        /// <summary>GDAL takes strings as NUL-terminated UTF-8.</summary>
        internal static byte[] Utf8(string s) => s == null ? null : Encoding.UTF8.GetBytes(s + "\0");

        internal static Exception LastError(string what)
        {
            string msg = Marshal.PtrToStringAnsi(CPLGetLastErrorMsg());
            return new ApplicationException(string.IsNullOrEmpty(msg) ? what + " failed" : msg);
        }

        internal static void Check(int ogrErr, string what)
        {
            if (ogrErr != 0) throw LastError(what);
        }
    }

    public class Ogr
    {
        public static void RegisterAll() => OgrNative.OGRRegisterAll();

        public static Driver GetDriverByName(string name)
        {
            IntPtr h = OgrNative.OGRGetDriverByName(OgrNative.Utf8(name));
            return h == IntPtr.Zero ? null : new Driver(h);
        }
    }

    public class Driver
    {
        readonly IntPtr handle;
        internal Driver(IntPtr handle) { this.handle = handle; }

        public DataSource CreateDataSource(string utf8_path, string[] options)
        {
            // Any data source option throws NotSupportedException here, whereas the bindings pass
            // options to the driver. Only a null or empty array gets through.
            if (options != null && options.Length > 0) throw new NotSupportedException("data source options");
            IntPtr h = OgrNative.OGR_Dr_CreateDataSource(handle, OgrNative.Utf8(utf8_path), IntPtr.Zero);
            if (h == IntPtr.Zero) throw OgrNative.LastError("CreateDataSource");
            return new DataSource(h);
        }
    }

    public class DataSource : IDisposable
    {
        IntPtr handle;
        internal DataSource(IntPtr handle) { this.handle = handle; }

        public Layer CreateLayer(string name, OSGeo.OSR.SpatialReference srs, wkbGeometryType geom_type, string[] options)
        {
            // A spatial reference or any layer option throws NotSupportedException here, whereas
            // the bindings would give the layer that system and hand the options to the driver.
            // Layers are only made without a coordinate system.
            if (srs != null || (options != null && options.Length > 0)) throw new NotSupportedException("spatial reference or layer options");
            IntPtr h = OgrNative.OGR_DS_CreateLayer(handle, OgrNative.Utf8(name), IntPtr.Zero, (int)geom_type, IntPtr.Zero);
            if (h == IntPtr.Zero) throw OgrNative.LastError("CreateLayer");
            return new Layer(h);
        }

        /// <summary>Closes the data source, which writes everything to disk.</summary>
        public void Dispose()
        {
            if (handle != IntPtr.Zero) OgrNative.OGR_DS_Destroy(handle);
            handle = IntPtr.Zero;
        }
    }

    /// <summary>A layer belongs to its data source, which frees it.</summary>
    public class Layer : IDisposable
    {
        readonly IntPtr handle;
        internal Layer(IntPtr handle) { this.handle = handle; }

        public int CreateField(FieldDefn field_def, int approx_ok)
        {
            int err = OgrNative.OGR_L_CreateField(handle, field_def.Handle, approx_ok);
            OgrNative.Check(err, "CreateField");
            return err;
        }

        public FeatureDefn GetLayerDefn() => new FeatureDefn(OgrNative.OGR_L_GetLayerDefn(handle));

        public int CreateFeature(Feature feature)
        {
            int err = OgrNative.OGR_L_CreateFeature(handle, feature.Handle);
            OgrNative.Check(err, "CreateFeature");
            return err;
        }

        public void Dispose() { }
    }

    public class FeatureDefn
    {
        internal readonly IntPtr Handle;
        internal FeatureDefn(IntPtr handle) { Handle = handle; }
    }

    public class FieldDefn : IDisposable
    {
        internal IntPtr Handle;
        public FieldDefn(string name, FieldType field_type) { Handle = OgrNative.OGR_Fld_Create(OgrNative.Utf8(name), (int)field_type); }
        ~FieldDefn() { Dispose(); }
        public void Dispose()
        {
            if (Handle != IntPtr.Zero) OgrNative.OGR_Fld_Destroy(Handle);
            Handle = IntPtr.Zero;
            GC.SuppressFinalize(this);
        }
    }

    public class Feature : IDisposable
    {
        internal IntPtr Handle;
        public Feature(FeatureDefn defn) { Handle = OgrNative.OGR_F_Create(defn.Handle); }

        public void SetField(int id, string value) => OgrNative.OGR_F_SetFieldString(Handle, id, OgrNative.Utf8(value));
        public void SetField(int id, int value) => OgrNative.OGR_F_SetFieldInteger(Handle, id, value);
        public void SetField(int id, double value) => OgrNative.OGR_F_SetFieldDouble(Handle, id, value);
        public void SetField(int id, int year, int month, int day, int hour, int minute, float second, int tzflag) =>
            OgrNative.OGR_F_SetFieldDateTimeEx(Handle, id, year, month, day, hour, minute, second, tzflag);

        /// <summary>The feature keeps a copy of the geometry.</summary>
        public int SetGeometry(Geometry geom)
        {
            int err = OgrNative.OGR_F_SetGeometry(Handle, geom == null ? IntPtr.Zero : geom.Handle);
            OgrNative.Check(err, "SetGeometry");
            return err;
        }

        public void Dispose()
        {
            if (Handle != IntPtr.Zero) OgrNative.OGR_F_Destroy(Handle);
            Handle = IntPtr.Zero;
        }
    }

    public class Geometry : IDisposable
    {
        internal IntPtr Handle;
        /// <summary>
        /// The constructor is private, so WKT through CreateFromWkt is the only way to get a
        /// geometry here, whereas the bindings can also construct an empty geometry from a
        /// wkbGeometryType.
        /// </summary>
        Geometry(IntPtr handle) { Handle = handle; }
        ~Geometry() { Dispose(); }

        public static Geometry CreateFromWkt(string wkt)
        {
            byte[] bytes = OgrNative.Utf8(wkt);
            IntPtr buffer = Marshal.AllocHGlobal(bytes.Length);
            try
            {
                Marshal.Copy(bytes, 0, buffer, bytes.Length);
                IntPtr cursor = buffer; // OGR moves the cursor past what it read
                OgrNative.Check(OgrNative.OGR_G_CreateFromWkt(ref cursor, IntPtr.Zero, out IntPtr h), "CreateFromWkt");
                return new Geometry(h);
            }
            finally { Marshal.FreeHGlobal(buffer); }
        }

        public void Dispose()
        {
            if (Handle != IntPtr.Zero) OgrNative.OGR_G_DestroyGeometry(Handle);
            Handle = IntPtr.Zero;
            GC.SuppressFinalize(this);
        }
    }
}
