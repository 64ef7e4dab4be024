/*
 * Declares the result at one path point: the propagation model result, the free-space figures, an
 * optional land-use loss and the resulting Field_dBu. LandUseLoss_dB is nullable, so it may be
 * absent. The interface implements ICsv.
 */
#region using
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.PropagationModel;
#endregion // using

namespace MitaTia.Tap7.Study
{
    public interface IStudyPointResult : ICsv
    {
        IWgs84PathPoint Point { get; }

        IPropagationModelResult Result { get; }

        IFreespaceResult Freespace { get; }

        double? LandUseLoss_dB { get; }

        double Field_dBu { get; }
    }
}
