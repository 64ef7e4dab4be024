/*
 * Returns the factor that turns a value in the given frequency unit into megahertz. Unit names are
 * matched case-insensitively, and an unknown name is logged and then thrown as an exception.
 */
using System;

using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Common.Units
{
    /// <summary>Frequency unit calculations.</summary>
    public sealed class Frequency
    {
        /// <summary>Get conversion factor from the indicated units to MHz.</summary>
        /// <param name="sunits">Frequency units.</param>
        /// <returns>Conversion factor.</returns>
        public static double GetToMHzConversionFactor(string sunits)
        {
            sunits.ThrowIfNull();

            double factor;
            // For example, 2.4 GHz times 1000.0 gives 2400 MHz, and 500 Hz times 1e-6 gives 0.0005
            // MHz.
            if ("GHz".Equals(sunits, StringComparison.OrdinalIgnoreCase)) { factor = 1000.0; }
            else if ("MHz".Equals(sunits, StringComparison.OrdinalIgnoreCase)) { factor = 1.0; }
            else if ("KHz".Equals(sunits, StringComparison.OrdinalIgnoreCase)) { factor = 0.001; }
            else if ("Hz".Equals(sunits, StringComparison.OrdinalIgnoreCase)) { factor = 1e-6; }
            else
            {
                String s = String.Format("Unknown frequency units '{0}'", sunits);
                NLog.LogManager.GetCurrentClassLogger().Error(s);
                // There is no default factor, so callers must catch this exception for
                // unrecognized units.
                throw new Tap7Exception(s);
            }
            return factor;
        }
    }
}
