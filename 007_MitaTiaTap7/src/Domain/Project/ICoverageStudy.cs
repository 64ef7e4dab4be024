/*
 * Settings of a coverage study: a transmitting fixed facility, a receiving mobile facility, and
 * the propagation, topo, land use, Fresnel and coverage area settings, all read-only, plus a lock
 * flag.
 */
using MitaTia.Tap7.Domain.Infrastructure;
using MitaTia.Tap7.PropagationModel;

namespace MitaTia.Tap7.Domain.Project
{
    public interface ICoverageStudy : IStudy
    {
        IFixedFacility TxFixedFacility { get; }

        MitaTia.Tap7.Infrastructure.MobileFacility.IMobileFacility RxMobileFacility { get; }

        IPropagationModelParameters PropagationModelParameters { get; }

        ITopoSettings TopoSettings { get; }

        ILandUseSettings LanduseSettings { get; }

        IFresnelSettings FresnelSettings { get; }

        ICoverageAreaSettings CoverageAreaSettings { get; }  

        bool IsLocked { get; }
    }
}
