/*
 * Declares the inputs of the Itm propagation model: climate and variability enumerations, and a
 * parameter interface with polarization, refractivity, soil constants and three variability
 * values. It also declares an enumeration of propagation modes. The delegate has the same
 * signature as CalculatePointStep.
 */
using System;

namespace MitaTia.Tap7.PropagationModel.Itm
{
    public enum LrClimateCode
    {
        Equatorial = 1,

        ContinentalSubtropical = 2,

        MaritimeSubtropical = 3,

        Desert = 4,

        ContinentalTemperate = 5,

        MaritimeTemperateLand = 6,

        MaritimeTemperateSea = 7,
    }

    public enum LrVariabilityMode
    {
        SingleMessage = 0,
        Individual = 1,
        Mobile = 2,
        Broadcast = 3
    }

    [Flags]
    public enum LrVariabilityModeOptions
    {
        /// <summary>
        /// Aliases share bits. TmmProcedure equals PointToPoint and PaceOnly equals Interference.
        /// LehpOnly is both bits, value 3, so HasFlag(PointToPoint) is true for it.
        /// </summary>
        None = 0,
        PointToPoint = 0x0001,
        Interference = 0x0002,
        TmmProcedure = PointToPoint,
        PaceOnly = Interference,
        LehpOnly = PointToPoint | Interference
    }

    /// <summary>
    /// Matches CalculatePointStep parameter for parameter, so a method fitting one fits the other.
    /// </summary>
    public delegate double PointStepCalculator(double topoStep, double pathLength, int numPathPoints);
    public interface ILrPropagationModelParameters : IPropagationModelParameters
    {
        bool HorizontalPolarization { get; set; }

        double SurfaceRefractivity { get; set; }
        double SeaLevelRefractivity { get; set; }
        double SoilPermitivity { get; set; }
        double SoilConductivity { get; set; }
        LrClimateCode ClimateCode { get; set; }

        LrVariabilityMode VariabilityMode { get; set; }
        LrVariabilityModeOptions VariabilityModeOptions { get; set; }
        double SituationVariability { get; set; }
        double LocationVariability { get; set; }
        double TimeVariability { get; set; }

        double CalculatePointStep(double topoStep, double pathLength, int numPathPoints);
    }

    public enum LrPropagationMode
    {
        /// <summary>
        /// The values are not contiguous. Undefined is -1 so it differs from LineOfSight, which is
        /// zero and is the default of an unset field.
        /// </summary>
        Undefined = -1,
        LineOfSight = 0,
        SingleHorizonDiffraction = 5,
        SingleHorizonTroposcatter = 6,
        DoubleHorizonDiffraction = 9,
        DoubleHorizonTroposcatter = 10,
    }

}
