/*
 * Maps one double value to a double result through Calculate.
 */
namespace Sydevex.Maps.GdalCsharp
{
    public interface IGdalUnaryCalculation
    {
        double Calculate(double x);
    }
}
