/*
 * Serves as the shared base for the raster tools. Construction configures GDAL and, where it
 * succeeds, OGR. The helpers look up a driver that can create files, verify input paths and
 * prepare output paths. The no-data table maps GDAL data type names to the value the calculators
 * write for skipped pixels and set on their output band.
 */
using OSGeo.GDAL;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Sydevex.Maps.GdalCsharp
{
    public class GdalOperations
    {
        protected readonly Dictionary<string, double> _defaultNDVLookup = new Dictionary<string, double>
        {
            {"Byte", 255},
            {"UInt16", 65535},
            {"Int16", -32767},
            {"UInt32", 4294967293},
            {"Int32", -2147483647},
            {"Float32", 1.175494351E-38},
            {"Float64", 1.7976931348623157E+308},
        };

        internal GdalOperations()
        {
            GdalConfiguration.ConfigureGdal();
            try
            {
                // Any exception from OGR configuration is swallowed, so construction goes on with
                // only GDAL configured.
                GdalConfiguration.ConfigureOgr();
            }
            catch (Exception)
            {
            }
        }

        protected Driver GetDriver(string format)
        {
            Driver driver = Gdal.GetDriverByName(format);
            if (driver == null)
            {
                throw new Exception("Format driver " + format + " not found, pick a supported driver.");
            }

            // Creation support is read from the default metadata domain and requires an exact
            // DCAP_CREATE=YES entry.
            bool supportsCreate = driver.GetMetadata("").Any(x => x.Equals("DCAP_CREATE=YES"));
            if (!supportsCreate)
            {
                throw new Exception("Format driver " + format + " does not support creation and piecewise writing.\nPlease select a format that does, such as GTiff (the default) or HFA (Erdas Imagine)."
                );
            }

            return driver;
        }

        protected void CheckFilesExists(string[] files)
        {
            // An empty array is rejected; otherwise the first missing path throws a
            // FileNotFoundException carrying that path.
            if (files.Length == 0)
            {
                throw new Exception("No files provided.");
            }

            foreach (string file in files)
            {
                if (!File.Exists(file))
                {
                    throw new FileNotFoundException(file);
                }
            }
        }

        protected static string DefaultOutputFilename()
        {
            string path = System.IO.Path.GetTempPath();
            // A fresh GUID in the temp directory makes the name unique; the delete call does
            // nothing unless a file already exists at that path.
            string file = Guid.NewGuid() + ".tiff";
            string filename = System.IO.Path.Combine(path, file);
            DeleteOutputIfExists(filename);
            return filename;
        }

        protected static void DeleteOutputIfExists(string outputFile)
        {
            // A null or empty path throws before any file system access.
            if (string.IsNullOrEmpty(outputFile))
            {
                throw new FileNotFoundException(outputFile);
            }
            if (File.Exists(outputFile))
            {
                File.Delete(outputFile);
            }
        }
    }
}
