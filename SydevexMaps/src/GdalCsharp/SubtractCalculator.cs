/*
 * Defines the pixel operations plugged into the calculators. The binary ones receive the first and
 * second file's pixel values as x and y, and the unary comparison yields a 1/0 mask.
 */
namespace Sydevex.Maps.GdalCsharp
{
    public class Subtract : IGdalBinaryCalculation
    {
        public double Calculate(double x, double y)
        {
            return x - y;
        }
    }

    public class Add : IGdalBinaryCalculation
    {
        public double Calculate(double x, double y)
        {
            return x + y;
        }
    }

    public class Divide : IGdalBinaryCalculation
    {
        public double Calculate(double x, double y)
        {
            // Division by zero follows IEEE double rules and gives infinity or NaN rather than an
            // exception.
            return x / y;
        }
    }

    public class Multiply : IGdalBinaryCalculation
    {
        public double Calculate(double x, double y)
        {
            return x * y;
        }
    }

    public class CompareWithZeroInclusive : IGdalUnaryCalculation
    {
        public double Calculate(double x)
        {
            return x >= 0 ? 1.0 : 0.0;
        }
    }
}
