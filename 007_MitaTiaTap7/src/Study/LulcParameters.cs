/*
 * Holds four settable land-use values. UseLulc gates the loss calculation, LookupLulc makes the
 * study ask LulcSource for the code, and LossTable turns a code into dB.
 */
using MitaTia.Tap7.Geo;

namespace MitaTia.Tap7.Study
{
    public class LulcParameters : ILulcParameters
    {
        public LulcParameters (bool lookupLulc, bool useLulc, ILulcSource source, ILulcLossTable lossTable)
        {
            LookupLulc = lookupLulc;
            UseLulc = useLulc;
            LulcSource = source;
            LossTable = lossTable;
        }

        public bool LookupLulc { get; set; }
        public bool UseLulc { get; set; }
        public ILulcSource LulcSource { get; set; }
        public ILulcLossTable LossTable { get; set; }
    }
}
