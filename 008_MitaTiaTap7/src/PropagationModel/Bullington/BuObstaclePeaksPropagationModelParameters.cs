/*
 * Holds the settings for the obstacle-peaks model: the shared fields of
 * PropagationModelParametersBase plus MinimumHeight_m. The copy constructor duplicates any
 * implementation of the interface. Equality compares the base fields and MinimumHeight_m within
 * EqualityTolerance, and CreatePropagationModel returns the matching model.
 */
using System;
using System.ComponentModel;
using MitaTia.Tap7.Common.Utility.Extensions;


namespace MitaTia.Tap7.PropagationModel.Bullington
{
    public class BuObstaclePeaksPropagationModelParameters : PropagationModelParametersBase, IBuObstaclePeaksPropagationModelParameters
    {
        public BuObstaclePeaksPropagationModelParameters()
        {
            Description = "Bullington (Obstacle Peaks)";
            Notes = string.Empty;
        }

        /// <summary>
        /// The base constructor receives buParams before the null check here runs.
        /// </summary>
        public BuObstaclePeaksPropagationModelParameters(IBuObstaclePeaksPropagationModelParameters buParams)
            : base(buParams)
        {
            buParams.ThrowIfNull();
            MinimumHeight_m = buParams.MinimumHeight_m;
        }

        IPropagationModel IPropagationModelParameters.CreatePropagationModel()
        {
            return CreatePropagationModel();
        }

        public BuObstaclePeaksPropagationModel CreatePropagationModel()
        {
            return new BuObstaclePeaksPropagationModel();
        }

        private double _minimumHeightM;

        /// <summary>
        /// Used by BuObstaclePeaks_Impl as the height step that divides values into bins. The
        /// setter raises PropertyChanged only when the value actually changes.
        /// </summary>
        public double MinimumHeight_m
        {
            get
            {
                return _minimumHeightM;
            }

            set
            {
                if (value.Equals(_minimumHeightM)) return;
                _minimumHeightM = value;
                RaisePropertyChanged("MinimumHeight_m");
            }
        }

        /// <summary>
        /// Returns false for null or for parameters belonging to any other model type.
        /// </summary>
        public override bool Equals(IPropagationModelParameters other)
        {
            if (other == null) return false;
            var typedOther = other as IBuObstaclePeaksPropagationModelParameters;
            if(typedOther == null) return false;
            return Equals(typedOther);
        }

        public bool Equals(IBuObstaclePeaksPropagationModelParameters other)
        {
            if (other == null) return false;
            bool retVal = base.Equals(other) && MinimumHeight_m.EqualsWithTolerance(other.MinimumHeight_m, EqualityTolerance);
            return retVal;
        }
    }
}
