/*
 * Holds the Okumura area and street types, the correction switches and their values. It can copy
 * them from any IOkPropagationModelParameters and compares them by value. On top of the base
 * comparison, double fields must agree within EqualityTolerance, while enums and switches must
 * match exactly.
 */
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.PropagationModel.Okumura
{
    /// <summary>
    /// Okumura parameters: the area and street types and the switches of the other corrections.
    /// </summary>
    public class OkPropagationModelParameters : PropagationModelParametersBase, IOkPropagationModelParameters
    {
        /// <summary>
        /// Starts at 50 % of locations, with the fraction set to match at 0.5. Every switch starts
        /// off (false), and SeaLevelElevation_m and DistanceFromRx_m start at 0.
        /// </summary>
        public OkPropagationModelParameters()
        {
            Description = "Okumura";
            Notes = string.Empty;
            LocationPercentage = 50.0;
            LocationFraction = 0.5;
        }

        /// <summary>
        /// Copies each Okumura field one to one. LocationPercentage and LocationFraction are taken
        /// as given, not derived from each other, so a source holding 90 and 0.5 keeps both values.
        /// </summary>
        public OkPropagationModelParameters(IOkPropagationModelParameters okParams)
            : base(okParams)
        {
            okParams.ThrowIfNull();
            AreaType = okParams.AreaType;
            StreetType = okParams.StreetType;
            AveragePathSlope = okParams.AveragePathSlope;
            MixedLandSea = okParams.MixedLandSea;
            SeaLevelElevation_m = okParams.SeaLevelElevation_m;
            RollingHills = okParams.RollingHills;
            LocationOnHills = okParams.LocationOnHills;
            DistanceFromRx_m = okParams.DistanceFromRx_m;
            IsolatedRidges = okParams.IsolatedRidges;
            PercentOfLocations = okParams.PercentOfLocations;
            LocationPercentage = okParams.LocationPercentage;
            LocationFraction = okParams.LocationFraction;
        }

        IPropagationModel IPropagationModelParameters.CreatePropagationModel()
        {
            return CreatePropagationModel();
        }

        public OkPropagationModel CreatePropagationModel()
        {
            return new OkPropagationModel();
        }

        public OkAreaType AreaType { get; set; }

        public OkStreetType StreetType { get; set; }

        public bool AveragePathSlope { get; set; }

        public bool MixedLandSea { get; set; }

        public double SeaLevelElevation_m { get; set; }

        public bool RollingHills { get; set; }

        public bool LocationOnHills { get; set; }

        public double DistanceFromRx_m { get; set; }

        public bool IsolatedRidges { get; set; }

        public bool PercentOfLocations { get; set; }

        public double LocationPercentage { get; set; }

        public double LocationFraction { get; set; }

        /// <summary>
        /// Parameters of any other model type compare unequal rather than throwing.
        /// </summary>
        public override bool Equals(IPropagationModelParameters other)
        {
            var okOther = other as IOkPropagationModelParameters;
            return okOther != null && Equals(okOther);
        }

        public bool Equals(IOkPropagationModelParameters other)
        {
            if (other == null) return false;
            // Two parameter sets whose SeaLevelElevation_m values differ by less than
            // EqualityTolerance count as equal. A different AreaType or any flipped switch makes
            // them unequal.
            return base.Equals(other)
                   && AreaType == other.AreaType
                   && StreetType == other.StreetType
                   && AveragePathSlope == other.AveragePathSlope
                   && MixedLandSea == other.MixedLandSea
                   && SeaLevelElevation_m.EqualsWithTolerance(other.SeaLevelElevation_m, EqualityTolerance)
                   && RollingHills == other.RollingHills
                   && LocationOnHills == other.LocationOnHills
                   && DistanceFromRx_m.EqualsWithTolerance(other.DistanceFromRx_m, EqualityTolerance)
                   && IsolatedRidges == other.IsolatedRidges
                   && PercentOfLocations == other.PercentOfLocations
                   && LocationPercentage.EqualsWithTolerance(other.LocationPercentage, EqualityTolerance)
                   && LocationFraction.EqualsWithTolerance(other.LocationFraction, EqualityTolerance);
        }
    }
}
