// Stand-in for SharpMap's map layers (SharpMap.Layers, not served): plain layer types with the members that
// GeneralExtensions.AssignTransformationToMapCS sets. No renderer: a layer only holds its reference system
// and transformations.
using ProjNet.CoordinateSystems;
using ProjNet.CoordinateSystems.Transformations;

namespace SharpMap.Layers
{
    public abstract class Layer
    {
        public int SRID { get; set; }
        public ICoordinateTransformation CoordinateTransformation { get; set; }
        public ICoordinateTransformation ReverseCoordinateTransformation { get; set; }
    }

    public class VectorLayer : Layer { }

    public class LabelLayer : Layer { }

    public class GdalRasterLayer : Layer
    {
        /// <summary>The raster's coordinate system as WKT.</summary>
        public string Projection { get; set; }

        /// <summary>Sets the transformations between the raster's Projection and the given system.</summary>
        public void ReprojectToCoordinateSystem(CoordinateSystem target)
        {
            var source = (CoordinateSystem)new CoordinateSystemFactory().CreateFromWkt(Projection);
            var factory = new CoordinateTransformationFactory();
            CoordinateTransformation = factory.CreateFromCoordinateSystems(source, target);
            ReverseCoordinateTransformation = factory.CreateFromCoordinateSystems(target, source);
        }
    }
}
