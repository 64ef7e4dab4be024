namespace MitaTia.Tap7.PropagationModel.Shadow
{
    using MitaTia.Tap7.Common.Utility.Extensions;

    /// <summary>
    ///  Represent the parameters used by the SH propagation model.
    /// </summary>
    public class ShPropagationModelParameters : PropagationModelParametersBase, IShPropagationModelParameters
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ShPropagationModelParameters"/> class.
        /// </summary>
        public ShPropagationModelParameters()
        {
            Description = "Shadow";
            Notes = string.Empty;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ShPropagationModelParameters"/> class.
        /// </summary>
        /// <param name="shParams">parameters for sh</param>
        public ShPropagationModelParameters(IShPropagationModelParameters shParams)
            : base(shParams)
        {
            // Only the null check is done here; the base constructor has already copied the shared
            // fields from shParams.
            shParams.ThrowIfNull();
        }

        #region ICreateModel Members

        /// <summary>
        /// The explicit interface member lets callers holding only the interface still get a model,
        /// while the public overload returns the concrete ShPropagationModel.
        /// </summary>
        IPropagationModel IPropagationModelParameters.CreatePropagationModel()
        {
            return CreatePropagationModel();
        }

        /// <summary>
        /// Creates a new sh propagation model.
        /// </summary>
        /// <returns>sh propagation model</returns>
        public ShPropagationModel CreatePropagationModel()
        {
            return new ShPropagationModel();
        }

        #endregion

        #region IEquatable<IPropagationModelParameters> Members

        /// <inheritdoc/>
        public override bool Equals(IPropagationModelParameters other)
        {
            // Any parameters that are not shadow parameters compare unequal, even when the base
            // fields match.
            return (other != null) && (other is IShPropagationModelParameters) && Equals((IShPropagationModelParameters)other);
        }

        /// <inheritdoc cref="System.IEquatable{T}.Equals(T)"/>
        public bool Equals(IShPropagationModelParameters other)
        {
            // Shadow parameters add no fields of their own, so equality rests entirely on the base
            // comparison.
            return (other != null) && base.Equals(other);
        }

        #endregion
    }
}
