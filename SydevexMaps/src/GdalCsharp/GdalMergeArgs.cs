using OSGeo.GDAL;
using System;

namespace Sydevex.Maps.GdalCsharp
{
    public class GdalMergeArgs
    {
        private (double, double) _pixelSizeForOutputFile;

        public string Format { get; set; } = "GTiff";

        /// <summary>
        /// Use separate image for each file. Results will be stacked.
        /// </summary>
        public bool Separate { get; set; }

        /// <summary>
        /// Use the color table in the first input image
        /// </summary>
        public bool UseColorTableFromFirstInputImage { get; set; }

        /// <summary>
        /// The create options for the dataset. (Driver dependent.)
        /// Default sets TFW=YES to generate a TiFF World file.
        /// </summary>
        public string[] DriverCreateOptions { get; set; } = new[] { "TFW=YES" };

        /// <summary>
        /// Pixelsize of the new image (xsize, ysize)
        /// </summary>
        public (double, double) PixelSizeForOutputFile
        {
            get { return _pixelSizeForOutputFile; }
            set { _pixelSizeForOutputFile = (value.Item1, -1 * Math.Abs(value.Item2)); }
        }

        /// <summary>
        /// Try a best fit within superlying rectangles
        /// </summary>
        public bool TargetAlignedPixels { get; set; }


        /// <summary>
        /// The union or extends of all rasters to merge
        /// </summary>
        public (double, double, double, double) ExtendsOfOutputFile { get; set; }
        
        /// <summary>
        /// The band data type for the output image
        /// </summary>
        public DataType OutputImageBandDataType { get; set; }
        /// <summary>
        /// NODATA_VALUES of input images
        /// </summary>
        public double? NoDataValue { get; set; }
        /// <summary>
        /// The NODATA_VALUES for the output file
        /// </summary>
        public double? OutputBandsNoDataValue { get; set; }
        /// <summary>
        /// Value to pre-initialize the output image with
        /// </summary>
        public double[] PreInitializedValues { get; set; }

        /// <summary>
        /// Create but not write.
        /// </summary>
        public bool CreateOnly { get; set; }
    }
}
