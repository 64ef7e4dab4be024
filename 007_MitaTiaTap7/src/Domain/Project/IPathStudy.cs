/*
 * Point-to-point study between a transmitting and a receiving fixed facility, with the same
 * propagation, topo, land use and Fresnel settings as a coverage study but no coverage area or
 * lock flag.
 */
using System;
using MitaTia.Tap7.Domain.Infrastructure;
using MitaTia.Tap7.PropagationModel;

namespace MitaTia.Tap7.Domain.Project
{
    public interface IPathStudy : IStudy, IEquatable<IPathStudy>
    {
        IFixedFacility TxFixedFacility { get; }
       
        IFixedFacility RxFixedFacility { get; }

        IPropagationModelParameters PropagationModelParameters { get; }

        ITopoSettings TopoSettings { get; }

        ILandUseSettings LanduseSettings { get; }

        IFresnelSettings FresnelSettings { get; }
    }
}
