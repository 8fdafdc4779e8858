/*
 * Combines two double values into one double result through Calculate.
 */
namespace Sydevex.Maps.GdalCsharp
{
    public interface IGdalBinaryCalculation
    {
        double Calculate(double x, double y);
    }
}
