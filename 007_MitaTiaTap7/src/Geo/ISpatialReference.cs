/*
 * A spatial reference that makes coordinates in itself and creates transforms from another
 * reference into it.
 */
namespace MitaTia.Tap7.Geo
{
    public interface ISpatialReference : ISpatialReferenceDescriptor
    {
        ICoordinate CreateCoordinate();
        ICoordinate CreateCoordinate(double x, double y);

        ICoordinateTransform CreateTransformFrom(ISpatialReference fromSr);
    }
}
