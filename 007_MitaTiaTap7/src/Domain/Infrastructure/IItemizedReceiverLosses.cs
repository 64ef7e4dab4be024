/*
 * Itemizes optional receiver-side losses in dB (circulator, connector, jumper, two misc, radome,
 * splitter), plus two line entries that carry their own loss.
 */
using System;

namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface IItemizedReceiverLosses: IEquatable<IItemizedReceiverLosses>
   {
      double? Circulator_dB { get; set; }
      double? Connector_dB { get; set; }
      double? Jumper_dB { get; set; }
      double? Misc1_dB { get; set; }
      double? Misc2_dB { get; set; }
      double? Radome_dB { get; set; }
      double? Splitter_dB { get; set; }
      ILine Line1 { get; set; }
      ILine Line2 { get; set; }
   }
}
