/*
 * Declares free-space figures for a study point: antenna gain and ERP by azimuth alone and by
 * azimuth with elevation, plus the free-space field. It implements ICsv.
 */
using MitaTia.Tap7.Common.Utility;

namespace MitaTia.Tap7.PropagationModel
{
    public interface IFreespaceResult : ICsv
    {
        double AzimuthAntennaGain_dBd { get;  }

        double AzimuthErp_dBm { get; }

        double AzElAntennGain_dBd { get; }

        double AzElErp_dBm { get; }

        double FreespaceField_dBu { get; }
    }
}
