/*
 * Metadata for a spatial reference: name, category, well-known text, EPSG code, owning factory,
 * valid X and Y ranges, geographic or projected kind and projected linear unit name.
 */
using MitaTia.Tap7.Common.Utility;

namespace MitaTia.Tap7.Geo
{
    public interface ISpatialReferenceDescriptor 
    {
        string Name { get; }
        string Category { get; }

        string WellKnownText { get; }

        int EpsgCode { get; }

        ISpatialReferenceFactory Factory { get; }

        NumericRange<double> XRange { get; }

        NumericRange<double> YRange { get; }

        bool IsGeographic { get; }

        bool IsProjected { get; }

        string ProjectionLinearUnits { get; }
    }
}
