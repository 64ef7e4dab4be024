/*
 * Bundles a fixed facility: description, site position, transmitter, receiver and filing
 * information, all settable, with the whole record equatable.
 */
using System;
using MitaTia.Tap7.Domain.Geo;

namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface IFixedFacility : IEquatable<IFixedFacility>
   {
      IDescription Description { get; set; }
      IGeodeticPosition Site { get; set; }
      ITransmitter Tx { get; set; }
      IReceiver Rx { get; set; }
      IFilingInformation FilingInfo { get; set; }
   }
}
