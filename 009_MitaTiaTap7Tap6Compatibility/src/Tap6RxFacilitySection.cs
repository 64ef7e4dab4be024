/*
 * Parses the [RX Facility] section of a TAP6 task file, given as key/value pairs, into an antenna
 * height with its units and AGL flag plus a list of Level entries. The constructor reads "Antenna
 * Height" first. It then turns every key that begins with "Level" into a Level by splitting the
 * value on '|'. Both the section and each Level work out their height in meters on demand, from
 * the stored number and unit text. A malformed height or a level value that is too short raises
 * Tap6TaskFileFormatException.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Common.Units;

namespace MitaTia.Tap7.Tap6Compatibility
{
    public class Tap6RxFacilitySection
    {
        #region Data

        public double AntennaHeight { get; private set; }
        /// <summary>
        /// Gets the antenna height in meters
        /// </summary>
        public double AntennaHeight_m
        {
            // The result is the stored number times the factor Length gives for the unit text, so
            // it depends on AntennaHeightUnits having been parsed.
            get { return AntennaHeight*Length.GetToMetersConversion(AntennaHeightUnits); }
        }
        public string AntennaHeightUnits { get; private set; }
        public bool IsAgl { get; private set; }
        public IList<Level> Levels { get; private set; }

        #endregion

        #region Ctors

        public Tap6RxFacilitySection(IDictionary<string, string> section)
        {
            section.ThrowIfNull();
            ParseAntennaHeightKey(section);
            ParseLevels(section);
        }

        #endregion

        #region Private methods

        private void ParseAntennaHeightKey(IDictionary<string, string> section)
        {
            // ex: Antenna Height = 70 m AGL
            string antennaHeight = section["Antenna Height"];
            // Splits on single spaces, so "70 m AGL" gives three tokens, while doubled spaces make
            // empty tokens and change the count. A missing key has already failed at the indexer.
            string[] antennaSplit = antennaHeight.Split(' ');
            const int numTokens = 3;
            // Any token count other than three throws, including too many.
            if (antennaSplit.Length != numTokens)
            {
                string msg = "Expected 'height units AGL/MSL' but found fewer fields in [RX Facility].'Antenna Height' value:'" + antennaHeight + "'";
                throw new Tap6TaskFileFormatException(msg);
            }
            AntennaHeight = TextConverter.Convert(antennaSplit[0], -1.0, "ParseAntennaHeightKey");
            AntennaHeightUnits = antennaSplit[1];
            // After trimming, any third token other than AGL (in any case) leaves IsAgl false, so
            // MSL and misspellings are treated alike.
            IsAgl = "AGL".Equals(antennaSplit[2].Trim(), System.StringComparison.OrdinalIgnoreCase);
        }

        private void ParseLevels(IDictionary<string, string> section)
        {
            Levels = new List<Level>();
            foreach (KeyValuePair<string, string> kvp in section)
            {
                // Keys match by prefix in any case, and Levels follow the dictionary's enumeration
                // order, not their numbers.
                if (!kvp.Key.StartsWith("Level", System.StringComparison.OrdinalIgnoreCase))
                    continue;
                Levels.Add(new Level(kvp.Key, kvp.Value));
            }
        }

        #endregion

        #region Local class

        public class Level
        {
            public Level(string iniKey, string iniValue)
            {
                iniKey.ThrowIfNull();
                Validate.Require<ArgumentException>(!string.IsNullOrWhiteSpace(iniKey), "Ini key empty");
                iniValue.ThrowIfNull();
                Validate.Require<ArgumentException>(!string.IsNullOrWhiteSpace(iniValue), "Ini value empty");

                // Get level #
                const string templatePattern = "Level ";
                // Takes everything after the six characters of "Level ", so "Level 3" gives Index
                // 3. A tail that does not parse as an int leaves Index 0, and a key shorter than
                // six characters makes Substring throw.
                string levelStr = iniKey.Substring(templatePattern.Length);
                int.TryParse(levelStr, out int levelStrNum);
                Index = levelStrNum;

                // Parse value
                string[] valSplit = iniValue.Split('|');
                // Fields beyond the ninth are ignored, while fewer than nine throw.
                if (valSplit.Length < 9)
                {
                    Index = Int32.MinValue;
                    Field = double.NaN;
                    FieldFraction = double.NaN;
                    AntennaHeight = double.NaN;
                    throw new Tap6TaskFileFormatException("RX Facility Level does not have required 9 fields '" + iniValue + "'");
                }
                // Number fields that fail to parse become 0 without error, and parsing uses the
                // invariant culture.
                double.TryParse(valSplit[0], NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out double val);
                Field = val;
                // FieldUnits is kept as is, not trimmed like AntennaHeightUnits, so Field_dBu
                // rejects a padded value such as " dBu".
                FieldUnits = valSplit[1];
                double.TryParse(valSplit[2], NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out val);
                // The third field is a percentage: 50 becomes 0.5.
                FieldFraction = val / 100.0;
                double.TryParse(valSplit[3], NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out val);
                I5010 = val;
                SCoverage = valSplit[4];
                double.TryParse(valSplit[5], NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out val);
                AntennaHeight = val;
                AntennaHeightUnits = valSplit[6].Trim();
                IsAgl = "AGL".Equals(valSplit[7].Trim(), System.StringComparison.OrdinalIgnoreCase);
                Description = valSplit[8];
            }

            public int Index { get; private set; }
            public double Field { get; private set; }
            public string FieldUnits { get; private set; }

            public double Field_dBu
            {
                get
                {
                    // Field is returned unchanged; since no other unit is converted, any unit
                    // other than dBu throws.
                    if (!"dbu".Equals(FieldUnits, System.StringComparison.OrdinalIgnoreCase))
                        throw new Tap6TaskFileFormatException("Field units are not dBu: " + FieldUnits);
                    return Field;
                }
            }
            public double FieldFraction { get; private set; }
            public double I5010 { get; private set; }
            public string SCoverage { get; private set; }
            public double AntennaHeight { get; private set; }
            public string AntennaHeightUnits { get; private set; }

            /// <summary>
            /// Gets the antenna height with units converted to meters
            /// </summary>
            public double AntennaHeight_m
            {
                get { return AntennaHeight * Length.GetToMetersConversion(AntennaHeightUnits); }
            }
            public bool IsAgl { get; private set; }
            public string Description { get; private set; }
        }

        #endregion
    }
}
