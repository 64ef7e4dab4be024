/*
 * Declares a tile by a bounding box, horizontal and vertical steps, and an ITapGeoCalc.
 */
#region using
using MitaTia.Tap7.Geo;
#endregion // using

namespace MitaTia.Tap7.Study.Tile
{
    public interface ITileDefinition
    {
        IGeoBoundingBox Rectangle { get; }

        double HorizontalStep_m { get; }

        double VerticalStep_m { get; }

        ITapGeoCalc GeoCalc { get; }
    }
}
