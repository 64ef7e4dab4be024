using System;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Geo
{
    /// <summary>
    /// Models the MODIS-10, or "IGBP (International Geosphere-Biosphere Program) 17 type classification scheme" 
    /// land cover classification (LULC) sometimes expressed as a CDED (Canadian Digital Elevation Data) ID.
    /// </summary>
    /// <remarks>
    /// Refer to TAP7-1277 for details about the MODIS format.
    /// </remarks>
    public class ModisLulcEncoding : ILulcEncoding
    {
        /// <summary> The instances unique name for this instance of an encoding. </summary>
        public const string Name = "MODIS";

        /// <summary>
        /// 256 entries cover every byte value, so ToNlcd2011 and FromNlcd2011 never index out of
        /// range. Slots that are never set return 0.
        /// </summary>
        private readonly byte[] _modisToNlcd = new byte[256];
        private readonly byte[] _nlcdToModis = new byte[256];

        /// <summary>
        /// Convert the value to the Nlcd_2011 encoding.
        /// </summary>
        /// <param name="b">The byte to convert.</param>
        /// <returns/>
        public byte ToNlcd2011(byte b)
        {
            return _modisToNlcd[b];
        }

        /// <summary>
        /// Convert the value from the Nlcd_2011 encoding.
        /// </summary>
        /// <param name="b">The Nlcd_2011 encoded value to convert.</param>
        /// <returns/>
        public byte FromNlcd2011(byte b)
        {
            return _nlcdToModis[b];
        }

        /// <summary>
        /// Unique name (enumeration) for this encoding scheme.
        /// </summary>
        public string SchemeName => Name;

        /// <summary>
        /// The displayable name associated with this tile.
        /// </summary>
        /// <param name="b">The Modis encode value.</param>
        public string ToDisplayable(byte b)
        {
            return Enum.GetName(typeof (ModisLandCover), (int)b);
        }

        /// <summary>
        /// Set the array that defines how to convert items in this encoding scheme.
        /// </summary>
        /// <param name="modisToNlcd">The MODIS to NLCD conversion array. 
        /// Note the index of this array is the MODIS byte that should be converted, and the value at the index is the resulting NLCD byte.</param>
        /// <remarks>The contents of inverse lookup array will also be updated.</remarks>
        public void SetConvertModisToNlcd2011(byte[] modisToNlcd)
        {
            modisToNlcd.ThrowIfNull();
            // An input longer than 256 makes CopyTo throw. A shorter input leaves the remaining
            // entries unchanged.
            modisToNlcd.CopyTo(_modisToNlcd, 0);

            // The loop runs from high to low index. When several MODIS codes map to one NLCD code,
            // the lowest MODIS code wins in the inverse table.
            for (var i = modisToNlcd.Length - 1; i >= 0; i--)
            {
                _nlcdToModis[modisToNlcd[i]] = (byte)i;
            }
        }
    }
}
