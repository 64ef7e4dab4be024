/*
 * Declares every input of one study job. It names the topographic and land-use settings, a
 * propagation model with its parameters, the transmitting fixed facility and the mobile facility.
 * It also holds three hooks whose signatures show where each applies: the pre-processor receives a
 * whole IWgs84ConstantAzimuthPath, the point filter receives one IWgs84PointBasic, and the
 * post-processor receives a finished IStudyPathResult.
 */
#region using
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Infrastructure.FixedFacility;
using MitaTia.Tap7.Infrastructure.MobileFacility;
using MitaTia.Tap7.PropagationModel;
#endregion // using

namespace MitaTia.Tap7.Study
{
    public interface IStudyJobParameters
    {
        ITopographicParameters TopographicParameters { get; }

        ILulcParameters LulcParameters { get; }
        
        /// <summary>
        /// The model and its parameters are held side by side, although IPropagationModelParameters
        /// can also create a model of its own.
        /// </summary>
        IPropagationModel PropagationModel { get; }

        IPropagationModelParameters PropagationModelParameters { get; }
        
        IFixedFacility TransmitFacility { get; }
        
        IMobileFacility MobileFacility { get; }

        IStudyPointFilter StudyPointFilter { get; }

        IStudyPathPreProcessor PathPreProcessor { get; }

        IStudyPathPostProcessor PathPostProcessor { get; }
    }
}
