/*
 * Combines two equally sized rasters pixel by pixel with a pluggable two-argument operation and
 * writes the result through the shared calculator pipeline. The base class opens and checks the
 * files, picks the output type and then calls CreateOutputBuffer. That method reads band 1 of both
 * inputs and applies the operation held in _calculation.
 */
using OSGeo.GDAL;
using System;

namespace Sydevex.Maps.GdalCsharp
{
    public class GdalBinaryCalculator : GdalCalculator
    {
        private IGdalBinaryCalculation _calculation;

        public GdalBinaryCalculator(IGdalBinaryCalculation calculation)
            : base()
        {
            SetOperation(calculation);
        }

        public void SetOperation(IGdalBinaryCalculation calculation)
        {
            // A null operation is rejected, and the constructor goes through here, so
            // CreateOutputBuffer always has an operation to call; SetOperation can also swap it
            // between Calculate calls.
            if (calculation == null)
                throw new NullReferenceException("calculation");

            _calculation = calculation;
        }

        public string Calculate(string fileA, string fileB, string outputfile)
        {
            return Calculate(new[] { fileA, fileB }, outputfile);
        }

        public string Calculate(string fileA, string fileB)
        {
            return Calculate(new[] { fileA, fileB });
        }

        protected override double[] CreateOutputBuffer(GdalDataset[] datasets, DataType outputDataType)
        {
            GdalDataset set1 = datasets[0];
            GdalDataset set2 = datasets[1];

            double NDV1 = set1.GetNoDataValue();
            double NDV2 = set2.GetNoDataValue();
            double NDVTarget = _defaultNDVLookup[Gdal.GetDataTypeName(outputDataType)];

            double[] outputBuffer = new double[set1.XSize * set1.YSize];
            double[] buffer1 = set1.GetRasterBuffer(1);
            double[] buffer2 = set2.GetRasterBuffer(1);

            for (int i = 0; i < outputBuffer.Length; i++)
            {
                double value1 = buffer1[i];
                double value2 = buffer2[i];
                double newValue = NDVTarget;

                // A pixel is computed only when neither input holds its own no-data value,
                // compared by exact equality. Otherwise it gets the output type's default no-data:
                // for example, value1 equal to NDV1 gives NDVTarget whatever value2 is.
                if (value1 != NDV1 && value2 != NDV2)
                {
                    newValue = _calculation.Calculate(value1, value2);
                }
                outputBuffer[i] = newValue;
            }
            return outputBuffer;
        }
    }
}
