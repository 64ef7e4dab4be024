/*
 * Lists the marker shapes ISimplePointStyle can use; CircleMarker is first and so is the zero
 * default.
 */
namespace MitaTia.Tap7.Mapper.Types
{
    public enum PointMarkerType
    {
        CircleMarker,
        SquareMarker,
        CrossMarker
    }
}
