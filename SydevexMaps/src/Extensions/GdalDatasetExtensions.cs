/*
 * Spatial helpers for GDAL rasters: the extent, the cell sizes and single-cell values of a dataset
 * all come from its six-number geotransform. GetSection reads the raster under a line's envelope
 * into a SimpleValueGrid and joins the pieces it returns into one line. The world-file and
 * image-format helpers turn an image file's extension into the matching world-file suffix or
 * System.Drawing format. SaveWorldFile writes six transform numbers next to the image.
 */
namespace Sydevex.Maps.Extensions
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    using NetTopologySuite.Geometries;    
    using NetTopologySuite.IO;
    using GeoAPI.Geometries;
    using OSGeo.GDAL;
    using System.IO;
    using System.Drawing.Imaging;
    using Sydevex.Maps.Grids;

    public static class GdalDatasetExtensions
    {
        /// <summary>
        /// returns the geometry of dataset extent
        /// </summary>
        /// <param name="image"></param>
        /// <returns></returns>
        public static Envelope Envelope(this Dataset image)
        {
            // The geotransform holds the origin at index 0 and 3 and the pixel size at index 1 and
            // 5; the rotation terms at index 2 and 4 are not read, so the extent is the unrotated
            // box.
            double[] adfGeoTransform = new double[6];
            image.GetGeoTransform(adfGeoTransform);
            double minx = adfGeoTransform[0];
            double maxy = adfGeoTransform[3];
            double maxx = minx + adfGeoTransform[1] * image.RasterXSize;
            // Index 5 is negative for north-up rasters, so this steps down from the top edge.
            // Example: top 1000, dy -10, 50 rows gives miny 500.
            double miny = maxy + adfGeoTransform[5] * image.RasterYSize;
            return new Envelope(minx, maxx, miny, maxy);
        }

        /// <summary>
        /// Pixel width in map units, read from geotransform index 1 on every call.
        /// </summary>
        public static double CellSizeX(this Dataset image)
        {
            double[] adfGeoTransform = new double[6];
            image.GetGeoTransform(adfGeoTransform);
            return adfGeoTransform[1];
        }

        /// <summary>
        /// Pixel height from index 5; negative for north-up rasters, which GetDoubleValue relies on
        /// to count rows downward from MaxY.
        /// </summary>
        public static double CellSizeY(this Dataset image)
        {
            double[] adfGeoTransform = new double[6];
            image.GetGeoTransform(adfGeoTransform);
            return adfGeoTransform[5];
        }

        /// <summary>
        /// Returns null for a coordinate outside the extent. Otherwise it reads the one cell under
        /// the coordinate from the given band as a double.
        /// </summary>
        public static double? GetDoubleValue(this Dataset image, int bandindex, Coordinate coordinate)
        {
            Envelope env = image.Envelope();
            double dx = image.CellSizeX();
            double dy = image.CellSizeY();

            if (!env.Intersects(coordinate))
                return null;
            //a coordinate on the right or bottom edge lies in the last column or row
            int rasterRow = Math.Min((int)Math.Floor((coordinate.Y - env.MaxY) / dy), image.RasterYSize - 1);
            int rasterColumn = Math.Min((int)Math.Floor((coordinate.X - env.MinX) / dx), image.RasterXSize - 1);

            Band b = image.GetRasterBand(bandindex);

            double[] data = new double[1];
            // Reads a 1x1 window at (column, row) into a one-element buffer.
            b.ReadRaster(rasterColumn, rasterRow, 1, 1, data, 1, 1, 0, 0);
            return data[0];
        }

        public static ILineString GetSection(this Dataset image, ILineString lineString)
        {
            // Only the part of the raster under the line's envelope is loaded.
            SimpleValueGrid grid = SimpleValueGrid.FromGdalDataset(image, lineString.EnvelopeInternal);
            List<ILineString> segmentlines = grid.GetSection(lineString);
            //reconstruct
            List<Coordinate> allCoordinates = new List<Coordinate>();
            // The pieces' coordinates are appended end to end in their order, and no shared
            // endpoints are removed.
            for(int i =0; i< segmentlines.Count; i++)
            {
                allCoordinates.AddRange(segmentlines[i].Coordinates);
            }
            return new LineString(allCoordinates.ToArray());           
        }

        /// <summary>
        /// The member names are the literal world-file suffixes; SaveWorldFile writes them with
        /// ToString().
        /// </summary>
        public enum WolrdFileExtensions
        {
            tfw,
            jgw,
            eww,
            gfw,
            j2w,
            pgw,
            bpw
        }

        /// <summary>
        /// Writes the world file beside the image, for example dir/map.png gives dir/map.pgw. It
        /// throws unless exactly six values are given.
        /// </summary>
        public static void SaveWorldFile(string imagefilename, double[] affinetransform)
        {
            
            if (affinetransform.Length != 6)
                throw new Exception("affine array must have size of 6");

            string path = Path.GetDirectoryName(imagefilename);
            string filename = Path.GetFileNameWithoutExtension(imagefilename);
            string delimeter = ".";

            var worlldfileextension = WolrdFileExtension(imagefilename);
            using (StreamWriter sw = new StreamWriter(Path.Combine(path, filename + delimeter + worlldfileextension.ToString())))
            {
                for (int i = 0; i < affinetransform.Length; i++)
                {
                    // Invariant culture makes the decimal separator a dot, whatever the machine's
                    // locale.
                    sw.WriteLine(affinetransform[i].ToString(System.Globalization.CultureInfo.InvariantCulture));
                }
                sw.Close();
            }

        }

        public static ImageFormat GetImageFormatByExtension(string filename)
        {            
            // The extension is matched lower-cased and without the dot, so "tiff" or "jpeg" fall
            // to the default case and throw; ecw and jp2 also throw.
            switch (Path.GetExtension(filename).Replace(".", "").ToLower())
            {
                case "jpg":
                    return System.Drawing.Imaging.ImageFormat.Jpeg;
                case "png":
                    return System.Drawing.Imaging.ImageFormat.Png;
                case "bmp":
                    return System.Drawing.Imaging.ImageFormat.Bmp;
                case "ecw":
                    throw new NotImplementedException();
                case "tif":
                    return System.Drawing.Imaging.ImageFormat.Tiff;
                case "jp2":
                    throw new NotImplementedException();
                case "gif":
                    return System.Drawing.Imaging.ImageFormat.Gif;
                default:
                    throw new NotImplementedException();
            }           
        }

        private static WolrdFileExtensions WolrdFileExtension(string filename)
        {
            // The suffix is the first and last letter of the image extension plus "w", as in jpg
            // to jgw; unlisted extensions throw.
            switch (Path.GetExtension(filename).Replace(".", "").ToLower())
            {
                case "jpg":
                    return WolrdFileExtensions.jgw;
                case "png":
                    return WolrdFileExtensions.pgw;
                case "bmp":
                    return WolrdFileExtensions.bpw;
                case "ecw":
                    return WolrdFileExtensions.eww;
                case "tif":
                    return WolrdFileExtensions.tfw;
                case "jp2":
                    return WolrdFileExtensions.j2w;
                case "gif":
                    return WolrdFileExtensions.gfw;
                default:
                    throw new NotImplementedException();
            }
        }

    }
}
