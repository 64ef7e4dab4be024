/*
 * Rectangular grid coverage with four WGS84 edge limits, read-only corner points, separate
 * north-south and east-west grid steps, a description and a further coverage boundary.
 */
using MitaTia.Tap7.Geo;

namespace MitaTia.Tap7.Domain.Project.CoverageArea
{
    public interface ITileCoverageGeometry : ICoverageGeometry
    {
        /// <summary>
        /// Each edge is nullable, so any of the four limits can be left unset.
        /// </summary>
        double? WestWgs84 { get; set; }
        double? EastWgs84 { get; set; }
        double? NorthWgs84 { get; set; }
        double? SouthWgs84 { get; set; }

        IWgs84Point TopLeft { get; }
        IWgs84Point BottomRight { get; }

        /// <summary>
        /// Read-only metre value, kept apart from the settable step number and its unit string.
        /// </summary>
        double NorthSouthGridStep_m { get; } 
        double NorthSouthGridStep { get; set; }
        string NorthSouthGridStepUnits { get; set; }

        double EastWestGridStep_m { get; }
        double EastWestGridStep { get; set; }
        string EastWestGridStepUnits { get; set; }

        string Description { get; set; }

        ICoverageBoundary Boundary { get; set; }
    }
}
