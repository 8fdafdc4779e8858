/*
 * Merges several georeferenced rasters into one output file, either mosaicking matching bands onto
 * a shared grid or stacking every input band as its own output band. The constructor fixes the
 * output extent, pixel size and band type from the arguments or the inputs. Merge then opens the
 * output for update if it already exists, or creates it. It applies optional no-data and fill
 * values and copies each input's overlapping window into place by world coordinates. At the end it
 * disposes the inputs and the output.
 */
using OSGeo.GDAL;
using System;
using System.IO;
using System.Linq;

namespace Sydevex.Maps.GdalCsharp
{
    public class GdalMerge : GdalOperations
    {
        private readonly string _outputfile;
        private readonly OSGeo.GDAL.Driver _driver;
        private readonly GdalDataset[] _sets;
        private readonly GdalMergeArgs _args;

        private double _upperLeft_X;
        private double _upperLeft_Y;
        private double _lowerRight_X;
        private double _lowerRight_Y;

        private double _pixelSize_X;
        private double _pixelSize_Y;

        private OSGeo.GDAL.DataType _bandType;

        public GdalMerge(string[] files, GdalMergeArgs args)
            : this(files, DefaultOutputFilename(), args)
        {
        }

        public GdalMerge(string[] files, string outputfile, GdalMergeArgs args)
            : base()
        {
            _outputfile = outputfile;
            CheckFilesExists(files);
            _args = args;
            _driver = GetDriver(_args.Format);

            // The inputs stay open from here until Merge disposes them in its finally block.
            _sets = files.Select(x => new GdalDataset(x)).ToArray();
            SetupOutputFileExtends();
            // Pixel size and band type default to the first input's values, not to a combination
            // of all inputs.
            SetPixelSize(_sets[0]);
            SetBandDataType(_sets[0]);
        }

        public string Merge()
        {
            int numberOfBands;
            Dataset outputset;
            // An existing output keeps its own size and georeferencing; only a new file gets the
            // computed extent, alignment and color table.
            if (TryOpeningAsExistingFile(out outputset))
            {
                numberOfBands = CalculateBandsForExistingFile(outputset);
            }
            else
            {
                numberOfBands = CalculateBandsForNewFile();
                outputset = CreateNewOutputDataset(numberOfBands);
            }

            try
            {
                if (_args.OutputBandsNoDataValue.HasValue)
                {
                    SetNoDataValueToOutputset(outputset);
                }

                if (_args.PreInitializedValues != null)
                {
                    PreInitializeOutputset(outputset);
                }

                // With CreateOnly the file is left sized, georeferenced and optionally filled but
                // holds no copied data; the finally block still disposes everything.
                if (_args.CreateOnly)
                {
                    return _outputfile;
                }

                CopyFilesFromSourceToInput(outputset, numberOfBands);
            }
            finally
            {
                _sets.ToList().ForEach(x => x.Dispose());
                outputset.Dispose();
            }

            return _outputfile;
        }        

        #region private calculations

        private void SetupOutputFileExtends()
        {
            // An all-zero tuple means no extent was given; any other value is read as upper-left
            // X, upper-left Y, lower-right X, lower-right Y.
            if (_args.ExtendsOfOutputFile != (0, 0, 0, 0))
            {
                _upperLeft_X = _args.ExtendsOfOutputFile.Item1;
                _upperLeft_Y = _args.ExtendsOfOutputFile.Item2;
                _lowerRight_X = _args.ExtendsOfOutputFile.Item3;
                _lowerRight_Y = _args.ExtendsOfOutputFile.Item4;
                return;
            }
            // The union assumes Y decreases downward. For example, inputs spanning X 0..10, Y
            // 20..10 and X 5..15, Y 25..12 give upper-left (0, 25) and lower-right (15, 10).
            _upperLeft_X = _sets.Min(s => s.UpperLeft_X);
            _upperLeft_Y = _sets.Max(s => s.UpperLeft_Y);
            _lowerRight_X = _sets.Max(s => s.LowerRight_X);
            _lowerRight_Y = _sets.Min(s => s.LowerRight_Y);
        }

        private void SetPixelSize(GdalDataset set)
        {
            // A (0, 0) pixel size falls back to the first input; the args setter has already made
            // a given Y size negative.
            if (_args.PixelSizeForOutputFile != (0, 0))
            {
                _pixelSize_X = _args.PixelSizeForOutputFile.Item1;
                _pixelSize_Y = _args.PixelSizeForOutputFile.Item2;
                return;
            }

            _pixelSize_X = set.PixelSize_X;
            _pixelSize_Y = set.PixelSize_Y;
        }

        private void SetBandDataType(GdalDataset set)
        {
            if (_args.OutputImageBandDataType == OSGeo.GDAL.DataType.GDT_Unknown)
            {
                _bandType = set.BandDataType;
                return;
            }

            _bandType = _args.OutputImageBandDataType;
        }


        private bool TryOpeningAsExistingFile(out Dataset outputset)
        {
            outputset = null;
            try
            {
                // The quiet handler keeps the probe from reporting errors for a missing file, and
                // the finally block pops a handler on every path.
                if (Gdal.PushErrorHandler("CPLQuietErrorHandler") != 0)
                {
                    return false;
                }

                outputset = Gdal.Open(_outputfile, Access.GA_Update);
                return true;
            }
            catch
            {
                return false;
            }
            finally
            {
                Gdal.PopErrorHandler();
            }
        }

        private Dataset CreateNewOutputDataset(int bands)
        {
            // Alignment snaps the extent outward to multiples of the pixel size. With pixel size
            // (10, -10), X 3..27 becomes 0..30 and Y 48..12 becomes 50..10, because negating the Y
            // size makes the divisor positive.
            if (_args.TargetAlignedPixels)
            {
                double inversPixelSizeY = -1 * _pixelSize_Y;

                _upperLeft_X = Math.Floor(_upperLeft_X / _pixelSize_X) * _pixelSize_X;
                _lowerRight_X = Math.Ceiling(_lowerRight_X / _pixelSize_X) * _pixelSize_X;

                _lowerRight_Y = Math.Floor(_lowerRight_Y / inversPixelSizeY) * inversPixelSizeY;
                _upperLeft_Y = Math.Ceiling(_upperLeft_Y / inversPixelSizeY) * inversPixelSizeY;
            }

            // GDAL geotransform order: origin X, pixel width, row rotation, origin Y, column
            // rotation, pixel height.
            double[] adfGeoTransform = { _upperLeft_X, _pixelSize_X, 0, _upperLeft_Y, 0, _pixelSize_Y };

            // Adding 0.5 before truncation rounds to the nearest pixel count. In the aligned
            // example the width is 30/10+0.5 = 3.5, truncated to 3, and the height is
            // (10-50)/(-10)+0.5 = 4.5, truncated to 4.
            int width = (int)(((_lowerRight_X - _upperLeft_X) / adfGeoTransform[1]) + 0.5);
            int height = (int)(((_lowerRight_Y - _upperLeft_Y) / adfGeoTransform[5]) + 0.5);

            Dataset outputset = _driver.Create(_outputfile, width, height, bands, _bandType, _args.DriverCreateOptions);
            if (outputset == null)
                throw new Exception("Creation failed, terminating gdal_merge.");

            outputset.SetGeoTransform(adfGeoTransform);
            outputset.SetProjection(_sets[0].GetProjection());

            // Only band 1 receives the first input's color table.
            if (_args.UseColorTableFromFirstInputImage && _sets[0].RasterColorTable != null)
            {
                outputset.GetRasterBand(1).SetRasterColorTable(_sets[0].RasterColorTable);
            }

            return outputset;
        }

        private int CalculateBandsForExistingFile(Dataset outputset)
        {
            int numberOfBands;

            // Stacking needs room for every input band in the existing file. Mosaicking writes
            // only as many bands as both the first input and the existing file have, so 3 input
            // bands onto a 1-band file copies 1.
            if (_args.Separate)
            {
                numberOfBands = _sets.Sum(s => s.NumberOfBands);
                if (outputset.RasterCount < numberOfBands)
                {
                    throw new Exception("Existing output file has less bands than the input files. You should delete it before. Terminating gdal_merge.");
                }
            }
            else
            {
                numberOfBands = Math.Min(_sets[0].NumberOfBands, outputset.RasterCount);
            }
            return numberOfBands;
        }

        private int CalculateBandsForNewFile()
        {
            if (!_args.Separate) return _sets[0].NumberOfBands;
            return _sets.Sum(s => s.NumberOfBands);
        }

        private void SetNoDataValueToOutputset(Dataset outputset)
        {
            for (int i = 0; i < outputset.RasterCount; i++)
            {
                outputset.GetRasterBand(i + 1).SetNoDataValue(_args.OutputBandsNoDataValue.Value);
            }
        }

        private void PreInitializeOutputset(Dataset outputset)
        {
            // With at least one value per band, each band is filled with its own value in order.
            // Otherwise a single value fills every band, and any other count fills nothing. For 3
            // bands, {5} fills all with 5, while {1, 2} fills none. The 0 passed to Fill is the
            // imaginary part.
            if (outputset.RasterCount <= _args.PreInitializedValues.Length)
            {
                for (int i = 0; i < outputset.RasterCount; i++)
                {
                    outputset.GetRasterBand(i + 1).Fill(_args.PreInitializedValues[i], 0);
                }
                return;
            }
            if (_args.PreInitializedValues.Length == 1)
            {
                for (int i = 0; i < outputset.RasterCount; i++)
                {
                    outputset.GetRasterBand(i + 1).Fill(_args.PreInitializedValues[0], 0);
                }
            }
        }

        private void CopyFilesFromSourceToInput(Dataset outputset, int nbrOfBands)
        {
            // Copy data from existing files into output file. 
            // This is done by reading varying bands (to be seperated bands) from each input file, 
            // and writing this data on calculated input file at assigned offset - other bands remains empty.
            int k = 1; // where to write the data in the outputset, current offset
            // Inputs are processed in array order, so where several cover the same output pixels
            // the later input's copy is written last.
            foreach (GdalDataset dataset in _sets)
            {
                if (!_args.Separate) // use the positions of the bands in outputset
                {
                    for (int bandNumber = 1; bandNumber < (nbrOfBands + 1); bandNumber++)
                    {
                        CopyInto(dataset, outputset, bandNumber, bandNumber, _args.NoDataValue);
                    }
                }
                else // use old and new positions according to the offset
                {
                    // k keeps counting across inputs. With input A of 2 bands and B of 1, A's
                    // bands go to output bands 1 and 2 and B's band goes to band 3.
                    for (int bandNumber = 1; bandNumber < (dataset.NumberOfBands + 1); bandNumber++)
                    {
                        CopyInto(dataset, outputset, bandNumber, k++, _args.NoDataValue);
                    }
                }
            }
        }

        /// <summary>
        /// Copy a band of raster into the output file. Lookung at coordinates.
        /// </summary>
        private void CopyInto(GdalDataset source, Dataset target, int s_band_n = 1, int t_band_n = 1, double? noDataValue = null)
        {
            // The target window comes from the output's own geotransform, so an existing output is
            // addressed by its own grid rather than by the computed extent.
            double[] t_geotransform = new double[6];
            target.GetGeoTransform(t_geotransform);

            double to_left = t_geotransform[0];
            double to_right = to_left + target.RasterXSize * t_geotransform[1];
            double to_top = t_geotransform[3];
            double to_bottom = to_top + target.RasterYSize * t_geotransform[5];

            double ulx = Math.Max(to_left, source.UpperLeft_X);
            double lrx = Math.Min(to_right, source.LowerRight_X);

            double uly, lry;

            // The overlap rectangle is the intersection of target and source; which Y bound is the
            // top depends on the sign of the pixel height.
            if (t_geotransform[5] < 0)
            {
                uly = Math.Min(to_top, source.UpperLeft_Y);
                lry = Math.Max(to_bottom, source.LowerRight_Y);
            }
            else
            {
                uly = Math.Max(to_top, source.UpperLeft_Y);
                lry = Math.Min(to_bottom, source.LowerRight_Y);
            }

            // If not lat/lon crossover and overlapping... 
            if (ulx >= lrx)
            {
                return;
            }
            // Together with the X check above, these checks end the copy without touching the
            // target when the overlap is empty in X or, for either Y direction, in Y.
            if (t_geotransform[5] < 0 && uly <= lry)
            {
                return;
            }
            if (t_geotransform[5] > 0 && uly >= lry)
            {
                return;
            }

            // Offsets add 0.1 before truncation to absorb floating error just below a whole pixel,
            // while the ends add 0.5 to round. With target origin X 0, pixel 10 and overlap
            // 30..75, the offset is 3 and the length is (7.5+0.5)-3 = 5. With top 100, pixel -10
            // and overlap Y 80..40, the offset is 2 and the length is 6-2 = 4.
            int newXoffsetInOutput = (int)((ulx - t_geotransform[0]) / t_geotransform[1] + 0.1);
            int newYoffsetInOutput = (int)((uly - t_geotransform[3]) / t_geotransform[5] + 0.1);

            int newXlength = (int)((lrx - t_geotransform[0]) / t_geotransform[1] + 0.5) - newXoffsetInOutput;
            int newYlength = (int)((lry - t_geotransform[3]) / t_geotransform[5] + 0.5) - newYoffsetInOutput;

            if (newXlength < 1 || newYlength < 1)
            {
                return;
            }

            // Source offsets are truncated without a tolerance, and the source and target window
            // sizes can differ; both windows are handed to CopyMachine.
            int xOffsetInSource = (int)((ulx - source.Geotransform[0]) / source.Geotransform[1]);
            int yOffsetInSource = (int)((uly - source.Geotransform[3]) / source.Geotransform[5]);

            int xWidthInSource = (int)(((lrx - source.Geotransform[0]) / source.Geotransform[1]) + 0.5) - xOffsetInSource;
            int yWidthInSource = (int)(((lry - source.Geotransform[3]) / source.Geotransform[5]) + 0.5) - yOffsetInSource;

            if (xWidthInSource < 1 || yWidthInSource < 1)
            {
                return;
            }

            // The source file is reopened read-only by path for each band copied, and disposed
            // after the copy.
            Dataset srcSet = Gdal.Open(source.File, Access.GA_ReadOnly);
            Band srcBand = srcSet.GetRasterBand(s_band_n);
            Band dstBand = target.GetRasterBand(t_band_n);

            CopyMachine worker = new CopyMachine(srcBand, xOffsetInSource, yOffsetInSource, xWidthInSource, yWidthInSource,
                                                          dstBand, newXoffsetInOutput, newYoffsetInOutput, newXlength, newYlength,
                                                          noDataValue);
            worker.RasterCopy();
            srcSet.Dispose();
        }

        #endregion
    }
}
