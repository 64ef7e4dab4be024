using System;

namespace MitaTia.Tap7.Geo
{
    /// <summary>
    /// Provides the enumeration of Nlcd 2011 land use land cover classifications to Tap7 clients.
    /// </summary>
    /// <remarks>
    /// Refer to TAP7-1277 for details about the NLCD format.
    /// </remarks>
    /// <seealso href="http://www.mrlc.gov/nlcd_definitions.php" />
    public class NlcdLulcEncoding : ILulcEncoding
    {
        /// <summary> The instances unique name for this instance of an encoding. </summary>
        public const string Name = "NLCD";

        /// <summary>
        /// Convert from an array of bytes in the NLCD encoding to the NLCD 2011 enumeration.
        /// </summary>
        /// <param name="b">The bytes to be converted.</param>
        /// <returns/>
        public byte ToNlcd2011(byte b)
        {
            // NLCD 2011 is the common encoding, so conversion in either direction returns the byte
            // unchanged.
            return b;
        }

        /// <summary>
        /// Convert from an array of NLCD 2011 bytes (enumeration) to an NLCD encoded array of bytes.
        /// </summary>
        /// <param name="b">The bytes to be converted.</param>
        /// <returns/>
        public byte FromNlcd2011(byte b)
        {
            return b;
        }

        /// <summary>
        /// Unique name (enumeration) for this encoding scheme.
        /// </summary>
        public string SchemeName => Name;

        /// <summary>
        /// The displayable name associated with an NLCD classification.
        /// </summary>
        public string ToDisplayable(byte b)
        {
            // Enum.GetName returns null for a byte with no named enum value.
            return Enum.GetName(typeof(Nlcd2011LandCoverClassification), (int)b);
        }
    }
}
