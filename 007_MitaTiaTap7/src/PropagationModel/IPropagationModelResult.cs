/*
 * Declares one propagation model outcome. Value, IsError, ErrorMessage and ErrorNum mirror the
 * four arguments of IPropagationModel.CreatePropagationModelResult, which has no argument for
 * IsValueLoss_dB.
 */
using MitaTia.Tap7.Common.Utility;

namespace MitaTia.Tap7.PropagationModel
{
    public interface IPropagationModelResult : ICsv
    {
        double Value { get; }

        bool IsValueLoss_dB { get; }
        
        bool IsError { get; }

        string ErrorMessage { get; }

        int ErrorNum { get; }
    }
}
