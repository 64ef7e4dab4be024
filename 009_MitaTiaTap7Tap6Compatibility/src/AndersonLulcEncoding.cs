/*
 * Translates land-use class codes between a named scheme and a second code set using two 256-entry
 * byte tables filled once in the constructor. The forward table comes from the given dictionary,
 * and any code missing from it maps to 0. The reverse table is derived from the forward one, and
 * display names are read from the given enum type.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;

namespace MitaTia.Tap7.Tap6Compatibility
{
    public class AndersonLulcEncoding : ILulcEncoding
    {
        private readonly Type _encodingEnumType;
        private readonly byte[] _toAnderson = new byte[256];
        private readonly byte[] _fromAnderson = new byte[256];

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1"), SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public AndersonLulcEncoding(string name, Type encodingEnumType, IDictionary<byte, byte> toAnderson)
        {
            name.ThrowIfNull();
            toAnderson.ThrowIfNull();
            encodingEnumType.ThrowIfNull();
            if (String.IsNullOrWhiteSpace(name)) throw new ArgumentException("Invalid empty LULC scheme name");
            SchemeName = name;
            _encodingEnumType = encodingEnumType;

            // Source coding to Anderson
            foreach (var k in toAnderson) {
                _toAnderson[k.Key] = k.Value;
            }
            // And target to compute reverse map
            for (int i = _toAnderson.Length - 1; i >= 0; --i) {
                _fromAnderson[_toAnderson[i]] = (byte)i;
            } 
        }

        public string SchemeName { get; }

        public string ToDisplayable(byte bScheme)
        {
            // Enum.GetName returns null when the enum has no member with this value.
            return Enum.GetName(_encodingEnumType, bScheme);
        }

        public byte ToNlcd2011(byte bScheme)
        {
            return _toAnderson[bScheme];
        }

        public byte FromNlcd2011(byte bAnderson)
        {
            return _fromAnderson[bAnderson];
        }
    }
}
