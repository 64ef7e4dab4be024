namespace MitaTia.Tap7.Study.Tile
{
    using MitaTia.Tap7.Common.Utility.Extensions;
    using MitaTia.Tap7.Geo;

    /// <summary>
    /// A rectangular study area with its north-south and east-west grid steps in metres; the steps
    /// turn into degrees through Tap7GeoCalc.
    /// </summary>
    public class TileDefinition : ITileDefinition
    {
        public TileDefinition(IGeoBoundingBox rectangle, double northSouthStep_m, double eastWestStep_m)
        {
            rectangle.ThrowIfNull();
            Rectangle = rectangle;
            VerticalStep_m = northSouthStep_m;
            HorizontalStep_m = eastWestStep_m;
            GeoCalc = new Tap7GeoCalc();
        }

        public IGeoBoundingBox Rectangle { get; private set; }

        public double HorizontalStep_m { get; private set; }

        public double VerticalStep_m { get; private set; }

        public ITapGeoCalc GeoCalc { get; private set; }
    }
}
