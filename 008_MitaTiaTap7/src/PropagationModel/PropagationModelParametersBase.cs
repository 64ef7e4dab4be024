/*
 * Abstract observable base for a set of propagation model parameters: description, notes and
 * effective curvature. Each setter stores a new value and raises a change notification only when
 * the value actually differs, so bindings are not refreshed for repeated assignments. Derived
 * types build either from defaults or by copying another IPropagationModelParameters, and they
 * extend the virtual Equals, which compares the strings exactly and the curvature within
 * EqualityTolerance.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Mvvm;
using FP = MitaTia.Tap7.PropagationModel.IFixedPropagationParameters;

namespace MitaTia.Tap7.PropagationModel
{
    // base type for propagation model parameter collections
    public abstract class PropagationModelParametersBase : SimplestInpcBase
    {
        /// <summary>
        /// Tolerance passed to EqualsWithTolerance when Equals compares EffectiveCurvature; the
        /// strings are compared exactly.
        /// </summary>
        public const double EqualityTolerance = 4.94e-322;

        #region -----  Construction  --------------------------

        /// <summary>
        /// Strings start empty rather than null, and EffectiveCurvature keeps its default of 0.
        /// </summary>
        protected PropagationModelParametersBase()
        {
            Description = string.Empty;
            Notes = string.Empty;
        }

        /// <summary>
        /// Copy constructor: validates the source with ThrowIfNull before reading it, then routes
        /// each value through its property setter.
        /// </summary>
        protected PropagationModelParametersBase(IPropagationModelParameters parameters)
        {
            parameters.ThrowIfNull();
            Description = parameters.Description;
            EffectiveCurvature = parameters.EffectiveCurvature;
            Notes = parameters.Notes;
        }

        #endregion


        #region -----  Properties  ---------------------------

        [PropagationModelParameter(FP.Description)]
        public string Description
        {
            get => _description;
            set
            {
                if (value == _description) return;
                _description = value;
                RaisePropertyChanged(nameof(Description));
            }
        }

        [PropagationModelParameter(FP.Notes)]
        public string Notes
        {
            get => _notes;
            set
            {
                if (value == _notes) return;
                _notes = value;
                RaisePropertyChanged(nameof(Notes));
            }
        }

        [PropagationModelParameter(FP.EffectiveCurvature, "")]
        [SuppressMessage("ReSharper", "CompareOfFloatsByEqualityOperator")]
        public double EffectiveCurvature
        {
            get => _effectiveCurvature;
            set {
                // double.Equals treats NaN as equal to NaN, so assigning NaN twice raises no
                // second notification, which == would not allow.
                if (value.Equals(_effectiveCurvature)) return;
                _effectiveCurvature = value;
                RaisePropertyChanged(nameof(EffectiveCurvature));
            }
        }

        #endregion


        #region  -----  IEquatable<IPropagationModelParameters> members  ---------

        /// <summary>
        /// Returns false for null; otherwise the strings must match case-sensitively and the
        /// curvature only needs to be within EqualityTolerance. Derived types override this to add
        /// their own parameters.
        /// </summary>
        public virtual bool Equals(IPropagationModelParameters other)
        {
            if (other == null) return false;
            var isEqual =
                string.Equals(Description, other.Description)
                && EffectiveCurvature.EqualsWithTolerance(other.EffectiveCurvature, EqualityTolerance)
                && string.Equals(Notes, other.Notes)
                ;
            return isEqual;
        }

        #endregion


        #region -----  Privates  --------------------------

        private string _description;
        private string _notes;
        private double _effectiveCurvature;
        
        #endregion
    }

}
