/*
 * Adds one total loss figure in dB to the itemized losses, with equality against both the itemized
 * and the total form.
 */
using System;
using System.Xml.Serialization;

namespace MitaTia.Tap7.Domain.Infrastructure
{
    public interface ITransmitterLosses : IItemizedTransmitterLosses, IEquatable<IItemizedTransmitterLosses>, IEquatable<ITransmitterLosses>
    {
        double TotalLosses_dB { get; set; } 
    }
}
