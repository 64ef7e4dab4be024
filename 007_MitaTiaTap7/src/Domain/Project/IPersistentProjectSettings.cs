/*
 * Keeps the last coverage transmit, path transmit and path receive fixed facilities as nullable
 * Guids.
 */
using System;

namespace MitaTia.Tap7.Domain.Project
{
    public interface IPersistentProjectSettings
    {
        Guid? LastCoverageTransmitFixedFacility { get; set; }
        Guid? LastPathTransmitFixedFacility { get; set; }
        Guid? LastPathReceiveFixedFacility { get; set; }
    }
}
