/*
 * Declares the land-use settings of a study: two flags, LookupLulc and UseLulc, an ILulcSource and
 * the ILulcLossTable used for losses.
 */
#region using
using MitaTia.Tap7.Geo;
#endregion // using

namespace MitaTia.Tap7.Study
{
    public interface ILulcParameters
    {
        bool LookupLulc { get; }

        bool UseLulc { get; }

        ILulcSource LulcSource { get; }

        ILulcLossTable LossTable { get; }
    }
}
