/*
 * Publishes a fixed, static list of antenna pattern file formats through the factory interface,
 * each given as two names and the file extensions it accepts.
 */
using System.Collections.Generic;
using MitaTia.Tap7.Common.IO;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Domain.Project;

namespace MitaTia.Tap7.Domain.Infrastructure
{
    public class AntennaFactory : IAntennaFactory
    {
        #region Static Members

        /// <summary>
        /// One array shared by every instance; the property returns this array itself rather than a
        /// copy.
        /// </summary>
        private static readonly FileFormatTuple[] SupportedFileTypes = new[]{
                                new FileFormatTuple("NSMA",  "NSMA", new[] { "txt" }), 
                                new FileFormatTuple("Planet MSI", "Planet", new[] { "txt", "msi" }),
                            };

        #endregion

        #region IAntennaFactory Members

        public IEnumerable<FileFormatTuple> SupportedAntennaPatternFileTypes
        {
            get { return SupportedFileTypes; }
        }

        #endregion
    }
}
