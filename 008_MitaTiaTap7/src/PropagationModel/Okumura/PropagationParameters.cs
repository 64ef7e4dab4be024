/*
 * Declares the read-only parameters of the Okumura model: an area type and a street type, each
 * with a zero NoCorrection member. It adds terrain and location switches along with their
 * distance, elevation and location values.
 */
namespace MitaTia.Tap7.PropagationModel.Okumura
{
    public enum OkAreaType
    {
        NoCorrection = 0,
        UrbanLarge = 1,
        UrbanMedium = 2,
        Suburban = 3,
        QuasiOpen = 4,
        Open = 5,
        /// <summary>
        /// Undefined aliases NoCorrection, so default(OkAreaType) is both.
        /// </summary>
        Undefined = NoCorrection
    }

    public enum OkStreetType
    {
        NoCorrection = 0,
        AcrossPath = 1,
        AlongPath = 2,
        /// <summary>
        /// Undefined and Free both equal NoCorrection, the zero default.
        /// </summary>
        Undefined = NoCorrection,
        Free = NoCorrection
    }

    public interface IOkPropagationModelParameters : IPropagationModelParameters
    {
        OkAreaType AreaType { get; }

        OkStreetType StreetType { get; }

        bool AveragePathSlope { get; }

        bool MixedLandSea { get; }

        double SeaLevelElevation_m { get; }

        bool RollingHills { get; }

        bool LocationOnHills { get; }

        double DistanceFromRx_m { get; }

        bool IsolatedRidges { get; }

        bool PercentOfLocations { get; }

        double LocationPercentage { get; }

        double LocationFraction { get; }
    }
}
