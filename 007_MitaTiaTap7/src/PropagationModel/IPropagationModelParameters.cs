#region using
using System;
using System.ComponentModel;
#endregion // using

namespace MitaTia.Tap7.PropagationModel
{
    /// <summary>
    /// Settings for one model; equality and change notice let a model be rebuilt when they change.
    /// </summary>
    public interface IPropagationModelParameters : INotifyPropertyChanged, IEquatable<IPropagationModelParameters>
    {
        /// <summary>
        /// Builds the model these settings belong to.
        /// </summary>
        IPropagationModel CreatePropagationModel();

        /// <summary>
        /// view-friendly description of this instance (i.e. TIREM)
        /// </summary>
        string Description { get; }

        /// <summary>
        /// Free text kept with the settings.
        /// </summary>
        string Notes { get; }

        /// <summary>
        /// compute the effective ee without the clutter adjudstment
        /// </summary>
        double EffectiveCurvature { get; }
    }    
}
