/*
 * Holds the settings the rounded obstacle calculation reads, on top of shared base fields such as
 * EffectiveCurvature. LossMode picks how diffraction and scatter losses are combined.
 * ObstacleResolution_m is the height step used to find terrain peaks. Setters raise a change
 * notification only when the value actually changes. The copy constructor and the tolerance-based
 * Equals let parameter sets be duplicated and compared.
 */
namespace MitaTia.Tap7.PropagationModel.RoundedObstacle
{
    using MitaTia.Tap7.Common.Units;
    using MitaTia.Tap7.Common.Utility.Extensions;

    /// <summary>
    /// Represent the parameters used by the RO propagation model.
    /// </summary>
    public class RoPropagationModelParameters : PropagationModelParametersBase, IRoPropagationModelParameters
    {
        #region Private Fields

        /// <summary>
        /// Backing fields for the two RO settings. Every write in this class goes through the
        /// property setters, so notifications are raised consistently.
        /// </summary>
        private RoLossMode _lossMode;

        private double _obstacleResolutionM;

        #endregion

        #region Constructors and Destructors

        /// <summary>
        /// Initializes a new instance of the <see cref="RoPropagationModelParameters"/> class.
        /// </summary>
        public RoPropagationModelParameters()
        {
            Description = "Default Rounded Obstacle";
            Notes = string.Empty;

            LossMode = RoLossMode.Minimum;
            // The default step is 5 feet converted to meters. It must stay positive, because
            // Ro_Impl divides terrain height differences by it.
            ObstacleResolution_m = 5.0 * Length.GetToMetersConversion("ft");
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RoPropagationModelParameters"/> class.
        /// </summary>
        /// <param name="roParams">parameters for <see cref="RoPropagationModel"/></param>
        public RoPropagationModelParameters(IRoPropagationModelParameters roParams)
            : base(roParams)
        {
            // The base constructor has already run with roParams by the time this check executes.
            roParams.ThrowIfNull();
            LossMode = roParams.LossMode;
            ObstacleResolution_m = roParams.ObstacleResolution_m;
        }

        #endregion

        #region IRoPropagationModelParameters Members

        /// <inheritdoc cref="IRoPropagationModelParameters.LossMode" />
        public RoLossMode LossMode
        {
            get { return _lossMode; }
            set
            {
                // An equal value returns early, so assigning the current value raises no
                // PropertyChanged.
                if (value == _lossMode)
                {
                    return;
                }

                _lossMode = value;
                RaisePropertyChanged("LossMode");
            }
        }

        /// <inheritdoc cref="IRoPropagationModelParameters.ObstacleResolution_m" />
        public double ObstacleResolution_m
        {
            get { return _obstacleResolutionM; }
            set
            {
                // Uses an exact double comparison, unlike Equals, which allows EqualityTolerance.
                // A change smaller than that tolerance therefore still raises a notification.
                if (value.Equals(_obstacleResolutionM))
                {
                    return;
                }

                _obstacleResolutionM = value;
                RaisePropertyChanged("ObstacleResolution_m");
            }
        }

        #endregion

        #region ICreateModel Members

        IPropagationModel IPropagationModelParameters.CreatePropagationModel()
        {
            return CreatePropagationModel();
        }

        /// <summary>
        /// Creates a new <see cref="RoPropagationModel"/>.
        /// </summary>
        /// <returns>a rounded obstacle propagation model</returns>
        public RoPropagationModel CreatePropagationModel()
        {
            return new RoPropagationModel();
        }

        #endregion

        #region IEquatable<IPropagationModelParameters> Members

        /// <inheritdoc/>
        public override bool Equals(IPropagationModelParameters other)
        {
            // Non-RO parameter sets, and null, are never equal to this one.
            return (other is IRoPropagationModelParameters) && Equals((IRoPropagationModelParameters)other);
        }

        /// <inheritdoc cref="System.IEquatable{T}.Equals(T)"/>
        public bool Equals(IRoPropagationModelParameters other)
        {
            if (other == null)
            {
                return false;
            }

            // LossMode must match exactly, while the resolution only has to agree within
            // EqualityTolerance.
            return base.Equals(other)                                             && 
                   (LossMode == other.LossMode)                                   &&
                   (ObstacleResolution_m.EqualsWithTolerance(other.ObstacleResolution_m, EqualityTolerance))
                   ;
        }

        #endregion
    }
}
