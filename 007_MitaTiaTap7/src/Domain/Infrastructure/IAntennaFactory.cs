/*
 * Lists the antenna pattern file formats a factory supports, as FileFormatTuple entries.
 */
using System.Collections.Generic;
using MitaTia.Tap7.Common.IO;

namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface IAntennaFactory
   {
      IEnumerable<FileFormatTuple> SupportedAntennaPatternFileTypes { get; }
   }
}
