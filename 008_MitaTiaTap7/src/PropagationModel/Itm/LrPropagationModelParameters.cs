using System.Diagnostics.Contracts;
using System.Runtime.CompilerServices;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.PropagationModel.Itm
{
    /// <summary>
    /// Longley-Rice model parameters.    
    /// </summary>
    /// <remarks>
    /// http://www.its.bldrdoc.gov/resources/radio-propagation-software/itm/default.aspx
    /// The original version of ITM.dll was developed for use in point-to-point analysis.
    /// Command line utilities allowed the creation of path profile data files
    /// that could be used to drive this routine.
    /// However, using this routine in an area analysis involves a different perspective
    /// for both terrain analysis and interpretation of the results of the analysis.
    /// So firstly, there is a decision on the separation of distance x between the transmitter
    /// and receiver, and the path that will be used in the analysis.
    /// The route topography modules provided in the ITM are useful in this regard as they
    /// find a subsampled terrain profile with a minimum size of (m_size = x/mpMinimum_path_step,
    /// num_pts ≤ m_size) entries.
    /// So more than a minimum path step length (currently mpMinimum_path_step= 20 m)
    /// and less than the whole path (x > mpMinimum_distance, currently mpMinimum_distance= 1000 m)
    /// will be interpreted as though it were a regular path divided up into intervals of about
    /// the same size as: x / m_size.
    /// The paths should avoid transmitter or receiver antenna heights less than or equal
    /// to zero as the program will exit.
    /// </remarks>
    public class LrPropagationModelParameters : PropagationModelParametersBase, ILrPropagationModelParameters
    {
        private bool _horizontalPolarization;
        private double _timeVariability;
        private double _locationVariability;
        private double _situationVariability;
        private LrVariabilityModeOptions _variabilityModeOptions;
        private LrVariabilityMode _variabilityMode;
        private LrClimateCode _climateCode;
        private double _soilConductivity, _soilPermitivity;
        private double _seaLevelRefractivity, _surfaceRefractivity;

        /// <summary>
        /// Defaults to continental temperate climate and uses the topo step directly as the point
        /// step; other numeric parameters start at zero.
        /// </summary>
        public LrPropagationModelParameters()
        {
            Description = "Longley-Rice";
            
            Notes = string.Empty;

            ClimateCode = LrClimateCode.ContinentalTemperate;

            PointStepCalculation = PointStepIsTopoStep;
        }

        /// <summary>
        /// Copies every Longley-Rice field but not the point step delegate, which is reset to the
        /// topo-step calculator.
        /// </summary>
        public LrPropagationModelParameters(ILrPropagationModelParameters lrParams) : base(lrParams)
        {
            lrParams.ThrowIfNull();

            ClimateCode             = lrParams.ClimateCode;
            HorizontalPolarization  = lrParams.HorizontalPolarization;
            LocationVariability     = lrParams.LocationVariability;
            SeaLevelRefractivity    = lrParams.SeaLevelRefractivity;
            SituationVariability    = lrParams.SituationVariability;
            SoilConductivity        = lrParams.SoilConductivity;
            SoilPermitivity         = lrParams.SoilPermitivity;
            SurfaceRefractivity     = lrParams.SurfaceRefractivity;
            TimeVariability         = lrParams.TimeVariability;
            VariabilityMode         = lrParams.VariabilityMode;
            VariabilityModeOptions  = lrParams.VariabilityModeOptions;

            PointStepCalculation = PointStepIsTopoStep;
        }

        IPropagationModel IPropagationModelParameters.CreatePropagationModel()
        {
            return CreatePropagationModel();
        }

        public LrPropagationModel CreatePropagationModel()
        {
            return new LrPropagationModel();
        }

        public bool HorizontalPolarization
        {
            get { return _horizontalPolarization; }
            set
            {
                // Setters skip unchanged values so no change notification fires when nothing
                // changed.
                if (value.Equals(_horizontalPolarization)) return;
                _horizontalPolarization = value;
                RaisePropertyChanged("HorizontalPolarization");
            }
        }

        /// <summary>
        /// This is a relative refractivity: N_s is the “surface refractivity” at sea level 
        /// normalized to zero altitude: difference between [N_s] and 315: [N_s]-315 (315 is a 
        /// the value for N_s for a continental temperate climate).
        /// </summary>
        public double SurfaceRefractivity
        {
            get { return _surfaceRefractivity; }
            set
            {
                if (value.Equals(_surfaceRefractivity)) return;
                _surfaceRefractivity = value;
                RaisePropertyChanged("SurfaceRefractivity");
            }
        }

        /// <summary>
        /// N_o is the actual sea level value for refractivity, which is expressed in N-units 
        /// by the formula:
        /// N = [(n - 1) × 106] where n is the index of refraction for moist air at normal 
        /// temperature, pressure and humidity at sea level. This is a number close to one. 
        /// The factor 10^6 converts the number to N units. If no nearby sounding data is 
        /// available, N_o is normally predicted to be 350 N units for “medium” sized land masses, 
        /// 370 for “temperate” climates and 400 for ocean.
        /// </summary>
        public double SeaLevelRefractivity
        {
            get { return _seaLevelRefractivity; }
            set
            {
                if (value.Equals(_seaLevelRefractivity)) return;
                _seaLevelRefractivity = value;
                RaisePropertyChanged("SeaLevelRefractivity");
            }
        }

        public double SoilPermitivity
        {
            get { return _soilPermitivity; }
            set
            {
                if (value.Equals(_soilPermitivity)) return;
                _soilPermitivity = value;
                RaisePropertyChanged("SoilPermitivity");
            }
        }

        public double SoilConductivity
        {
            get { return _soilConductivity; }
            set
            {
                if (value.Equals(_soilConductivity)) return;
                _soilConductivity = value;
                RaisePropertyChanged("SoilConductivity");
            }
        }

        public LrClimateCode ClimateCode
        {
            get { return _climateCode; }
            set
            {
                if (value == _climateCode) return;
                _climateCode = value;
                RaisePropertyChanged("ClimateCode");
            }
        }

        public LrVariabilityMode VariabilityMode
        {
            get { return _variabilityMode; }
            set
            {
                if (value == _variabilityMode) return;
                _variabilityMode = value;
                RaisePropertyChanged("VariabilityMode");
            }
        }

        public LrVariabilityModeOptions VariabilityModeOptions
        {
            get { return _variabilityModeOptions; }
            set
            {
                if (value == _variabilityModeOptions) return;
                _variabilityModeOptions = value;
                RaisePropertyChanged("VariabilityModeOptions");
            }
        }

        public double SituationVariability
        {
            get { return _situationVariability; }
            set
            {
                if (value.Equals(_situationVariability)) return;
                _situationVariability = value;
                RaisePropertyChanged("SituationVariability");
            }
        }

        public double LocationVariability
        {
            get { return _locationVariability; }
            set
            {
                if (value.Equals(_locationVariability)) return;
                _locationVariability = value;
                RaisePropertyChanged("LocationVariability");
            }
        }

        public double TimeVariability
        {
            get { return _timeVariability; }
            set
            {
                if (value.Equals(_timeVariability)) return;
                _timeVariability = value;
                RaisePropertyChanged("TimeVariability");
            }
        }

        /// <summary>
        /// Parameters of another model type never compare equal, even with matching base values.
        /// </summary>
        public override bool Equals(IPropagationModelParameters other)
        {
            if (other == null) return false;

            var otherLr = other as ILrPropagationModelParameters;
            if (otherLr == null) return false;

            return Equals(otherLr);
        }

        public bool Equals(ILrPropagationModelParameters other)
        {
            if (other == null) return false;

            // Floating values compare within EqualityTolerance, so tiny differences still count as
            // equal; enums and the flag compare exactly.
            var equal = base.Equals(other)
                      && this.ClimateCode == other.ClimateCode
                      && this.HorizontalPolarization == other.HorizontalPolarization
                      && this.LocationVariability.EqualsWithTolerance(other.LocationVariability, EqualityTolerance)
                      && this.SeaLevelRefractivity.EqualsWithTolerance(other.SeaLevelRefractivity, EqualityTolerance)
                      && this.SituationVariability.EqualsWithTolerance(other.SituationVariability, EqualityTolerance)
                      && this.SoilConductivity.EqualsWithTolerance(other.SoilConductivity, EqualityTolerance)
                      && this.SoilPermitivity.EqualsWithTolerance(other.SoilPermitivity, EqualityTolerance)
                      && this.SurfaceRefractivity.EqualsWithTolerance(other.SurfaceRefractivity, EqualityTolerance)
                      && this.TimeVariability.EqualsWithTolerance(other.TimeVariability, EqualityTolerance)
                      && this.VariabilityMode == other.VariabilityMode
                      && this.VariabilityModeOptions == other.VariabilityModeOptions;

            return equal;
        }

        /// <summary>
        /// Delegate function that implements point step calculation.
        /// </summary>
        public PointStepCalculator PointStepCalculation { get; set; }

        /// <summary>
        /// Calculate the step between elevation points to use
        /// in propagation calculations.
        /// </summary>
        public double CalculatePointStep(double topoStep, double pathLength, int numPathPoints)
        {
            // Throws if PointStepCalculation has been set to null.
            return PointStepCalculation(topoStep, pathLength, numPathPoints);
        }

        public static double PointStepIsTopoStep(double topoStep, double pathLength, int numPathPoints)
        {
            return topoStep;
        }

        /// <summary>
        /// Spreads path length evenly over intervals, e.g. 10000 m over 11 points gives a 1000 m
        /// step; numPathPoints of 1 divides by zero.
        /// </summary>
        public static double PointStepIsAverage(double topoStep, double pathLength, int numPathPoints)
        {
            var topoIntervals = numPathPoints - 1;
            var averageStep = pathLength / topoIntervals;
            return averageStep;
        }
    }
}
