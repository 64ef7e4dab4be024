/*
 * Holds settings for the shadow fixed angle model, adding no fields to
 * PropagationModelParametersBase. The copy constructor relies on the base to copy everything,
 * equality reduces to the base comparison, and CreatePropagationModel returns an
 * SfPropagationModel.
 */
using System;
using MitaTia.Tap7.Common.Utility.Extensions;


namespace MitaTia.Tap7.PropagationModel.Shadow
{
    public class SfPropagationModelParameters : PropagationModelParametersBase, ISfPropagationModelParameters
    {
        public SfPropagationModelParameters()
        {
            Description = "Shadow Fixed Angle";
            Notes = string.Empty;
        }

        /// <summary>
        /// The base constructor receives sfParams before the null check runs.
        /// </summary>
        public SfPropagationModelParameters(ISfPropagationModelParameters sfParams)
            : base(sfParams)
        {
            sfParams.ThrowIfNull();
        }

        IPropagationModel IPropagationModelParameters.CreatePropagationModel()
        {
            return CreatePropagationModel();
        }

        public SfPropagationModel CreatePropagationModel()
        {
            return new SfPropagationModel();
        }

        /// <summary>
        /// Returns false for null or for parameters of any other model type.
        /// </summary>
        public override bool Equals(IPropagationModelParameters other)
        {
            if (other == null) return false;
            var typedOther = other as ISfPropagationModelParameters;
            if (typedOther == null) return false;
            return Equals(typedOther);
        }

        public bool Equals(ISfPropagationModelParameters other)
        {
            if (other == null) return false;
            bool retVal = base.Equals(other);
            return retVal;
        }
    }
}
