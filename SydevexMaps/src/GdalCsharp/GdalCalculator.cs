/*
 * Runs a raster calculation over one or more input files and writes a single-band GeoTIFF.
 * Calculate checks the inputs, clears the output path, opens every file and requires equal pixel
 * dimensions. It then picks the output data type and asks the subclass for the pixel values
 * through CreateOutputBuffer. Finally it creates the output with the first input's georeferencing
 * and the type's default no-data value, and writes the buffer into it.
 */
using OSGeo.GDAL;
using System;
using System.Linq;

namespace Sydevex.Maps.GdalCsharp
{
    public abstract class GdalCalculator : GdalOperations
    {
        /// <summary>
        /// Subclasses return one value per pixel in row order, of length XSize*YSize of the inputs;
        /// WriteBufferInDataset rejects any other length.
        /// </summary>
        protected abstract double[] CreateOutputBuffer(GdalDataset[] datasets, DataType outputDataType);

        protected string Calculate(string[] files)
        {
            return Calculate(files, DefaultOutputFilename());
        }

        protected string Calculate(string[] files, string outputFile)
        {
            CheckFilesExists(files);

            DeleteOutputIfExists(outputFile);

            GdalDataset[] sets = files.Select(f => new GdalDataset(f)).ToArray();

            if (!AllHaveTheSameDimensions(sets))
            {
                throw new ArgumentException("Raster files do not have the same size.");
            }

            // The output type is the largest DataType enum value among the inputs, so mixing Byte
            // and Float32 bands yields Float32.
            DataType outputDataType = sets.Select(s => s.BandDataType).Max(dt => dt);

            double[] outputBuffer = CreateOutputBuffer(sets, outputDataType);

            GdalDataset originSet = sets[0];

            // The using block releases the output dataset after the write, before the path is
            // returned.
            using (Dataset outds = CreateOutputDataSet(outputFile, outputDataType, originSet))
            {
                WriteBufferInDataset(outds, outputBuffer, originSet);
            }

            return outputFile;
        }

        private bool AllHaveTheSameDimensions(GdalDataset[] sets)
        {
            // Every dataset is compared with the first, and only pixel sizes are checked here.
            return sets.All(s => s.XSize == sets[0].XSize && s.YSize == sets[0].YSize);
        }

        private Dataset CreateOutputDataSet(string outputFile, DataType outputDataType, GdalDataset originSet)
        {
            Driver driver = GetDriver("GTiff");
            const int bandCount = 1;

            int xLength = originSet.XSize;
            int yLength = originSet.YSize;
            string[] additionalOptions = new string[0];

            Dataset outDataset = driver.Create(outputFile, xLength, yLength, bandCount, outputDataType, additionalOptions);

            CPLErr transformationSetResult = outDataset.SetGeoTransform(originSet.Geotransform);
            CPLErr projectionSetResult = outDataset.SetProjection(originSet.GetProjection());

            if (transformationSetResult != CPLErr.CE_None)
            {
                throw new Exception(string.Format("Set transformation error {0}", transformationSetResult));
            }

            if (projectionSetResult != CPLErr.CE_None)
            {
                throw new Exception(string.Format("Set transformation error {0}", projectionSetResult));
            }

            Band ndvBand = outDataset.GetRasterBand(1);

            // The no-data value comes from the type-name lookup; a type whose name is not a key
            // there makes the dictionary throw KeyNotFoundException.
            double ndv = _defaultNDVLookup[Gdal.GetDataTypeName(outputDataType)];
            CPLErr setNdvResult = ndvBand.SetNoDataValue(ndv);

            if (setNdvResult != CPLErr.CE_None)
            {
                throw new Exception(string.Format("Set no data value error {0}", setNdvResult));
            }

            return outDataset;
        }

        private void WriteBufferInDataset(Dataset outputDataset, double[] buffer, GdalDataset originSet)
        {
            // Set up the problem
            int xOffset = 0;
            int yOffset = 0;
            int xLength = originSet.XSize;
            int yLength = originSet.YSize;
            int outputBandCount = 1;
            int[] bandTargets = { 1 };
            // Zero pixel and line spacing let GDAL use its default packed layout, which matches a
            // row-major buffer of xLength*yLength doubles.
            int pixSpace = 0;
            int lineSpace = 0;
            int bandSpace = 1;

            // Check the buffer size
            if (buffer.Length != xLength * yLength)
            {
                throw new Exception("Buffer size mismatch with origin set");
            }

            CPLErr writeResult = outputDataset.WriteRaster(xOffset, yOffset, xLength, yLength, buffer, xLength, yLength, outputBandCount, bandTargets, pixSpace, lineSpace, bandSpace);

            if (writeResult != CPLErr.CE_None)
            {
                throw new Exception(string.Format("Write in buffer error {0}", writeResult));
            }
        }
    }
}
