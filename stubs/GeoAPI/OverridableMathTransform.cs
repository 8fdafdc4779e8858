// Stand-in for ProjNet4GeoAPI's MathTransform, whose Transform(double[]) could be overridden: ProjNET 2
// made it non-virtual and added Transform(ref x, ref y, ref z), which Visual Basic cannot override beside
// its by-value twin. Custom transforms (SydevexMapsTransforms' MathTransformBase) inherit this class and override
// Transform(double[]); every other ProjNET 2 entry point routes through it.
namespace ProjNet.CoordinateSystems.Transformations
{
    public abstract class OverridableMathTransform : MathTransform
    {
        public new abstract double[] Transform(double[] point);

        public sealed override void Transform(ref double x, ref double y, ref double z)
        {
            var result = Transform(new[] { x, y, z });
            x = result[0];
            y = result[1];
            if (result.Length > 2) z = result[2];
        }
    }
}
