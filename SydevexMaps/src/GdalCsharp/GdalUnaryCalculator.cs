/*
 * Maps every pixel of band 1 of one raster through a pluggable single-argument operation. The
 * shared calculator pipeline handles the file checks, the output type and the writing.
 */
using System;
using OSGeo.GDAL;

namespace Sydevex.Maps.GdalCsharp
{
    public class GdalUnaryCalculator : GdalCalculator
    {
        private IGdalUnaryCalculation _calculation;

        public GdalUnaryCalculator(IGdalUnaryCalculation calculation)
            : base()
        {
            SetOperation(calculation);
        }


        public string Calculate(string file, string outputfile)
        {
            return Calculate(new[] { file }, outputfile);
        }

        public string Calculate(string file)
        {
            return Calculate(new[] { file });
        }

        public void SetOperation(IGdalUnaryCalculation calculation)
        {
            // Rejecting null here and in the constructor keeps CreateOutputBuffer from calling a
            // missing operation.
            if (calculation == null)
                throw new NullReferenceException("calculation");

            _calculation = calculation;
        }

        protected override double[] CreateOutputBuffer(GdalDataset[] datasets, DataType outputDataType)
        {
            GdalDataset set1 = datasets[0];

            double NDV1 = set1.GetNoDataValue();
            double NDVTarget = _defaultNDVLookup[Gdal.GetDataTypeName(outputDataType)];

            double[] outputBuffer = new double[set1.XSize * set1.YSize];
            double[] buffer1 = set1.GetRasterBuffer(1);

            for (int i = 0; i < outputBuffer.Length; i++)
            {
                double value1 = buffer1[i];
                double newValue = NDVTarget;

                // Input pixels equal to the file's no-data value, by exact comparison, become the
                // output type's default no-data instead of going to the operation. For example,
                // with NDV1 of -9999, a pixel of -9999 is written as NDVTarget.
                if (value1 != NDV1)
                {
                    newValue = _calculation.Calculate(value1);
                }
                outputBuffer[i] = newValue;
            }
            return outputBuffer;
        }
    }
}
