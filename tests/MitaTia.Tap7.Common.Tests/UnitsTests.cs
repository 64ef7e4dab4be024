/*
 * Checks the unit converters and the latitude and longitude parsers and formatters. Conversions
 * are compared with known values. One angle is formatted and parsed back in each AngleFormat. Bad
 * input is reported in different ways by different converters: an out flag, a tuple member, an
 * exception, the default passed in, or the text returned unchanged.
 */
using System;
using System.Globalization;
using MitaTia.Tap7.Common.Units;
using Xunit;

namespace MitaTia.Tap7.Common.Tests
{
    public class UnitsTests
    {
        /// <summary>
        /// Invariant culture keeps "." as the decimal mark whatever culture the machine uses.
        /// </summary>
        private static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

        [Fact]
        public void ConvertsEachKindOfUnit()
        {
            // The string holds value then unit, and the result is in metres: 100 ft gives 30.48;
            // -1.0 is the fallback returned when parsing fails.
            Assert.Equal(30.48, Length.Convert("100 ft", -1.0, "test"), 6);
            Assert.Equal(1.609344, Length.ConvertUnits(1.0, "mi", "km"), 6);
            // 30 dBm is 1 W.
            Assert.Equal(1.0, Power.ConvertPower(30.0, "dBm", "W"), 9);
            Assert.Equal(-46.9897, SignalStrength.Convert(60.0, "dBuV", "dBm", null).Item1, 4);
            Assert.Equal(1.0, SignalStrength.Convert(0.0, "dBmV", "mV", 50.0).Item1, 9);
            // 2.15 dBi equals 0 dBd, and a REL ratio of 1.0 is also 0 dBd.
            Assert.Equal(0.0, AntennaGain.ConvertGain(2.15, "dBi", "dBd").Item1, 9);
            Assert.Equal(0.0, AntennaGain.ConvertGain(1.0, "REL", "dBd").Item1, 9);
            Assert.Equal(1000.0, Frequency.GetToMHzConversionFactor("GHz"));
        }

        [Theory]
        [InlineData(AngleFormat.DegMinSec, "-36 45 30")]
        [InlineData(AngleFormat.DegMin, "-36 45.5")]
        [InlineData(AngleFormat.DecDeg, "-36.758333")]
        public void FormatsAndParsesLatitudeAndLongitudeInEachFormat(AngleFormat format, string expected)
        {
            // 45.5 minutes is 45 min 30 s, so -36.758333 degrees matches all three expected
            // strings.
            double deg = -(36 + 45.5 / 60);
            Assert.Equal(expected, Latitude.Format(deg, format, Inv));
            Assert.Equal(expected, Longitude.Format(deg, format, Inv));
            // ParseAny returns a nullable whose Value is degrees; Parse returns a tuple whose
            // Item2 is degrees.
            Assert.Equal(deg, Latitude.ParseAny(expected).Value, 6);
            Assert.Equal(deg, Longitude.Parse(expected).Item2, 6);
            Assert.Equal(expected, Angle.FormatDeg(deg, format, Inv));
        }

        [Fact]
        public void DirectionFlagSetsTheSignAndRangeBoundIsExclusive()
        {
            // A trailing hemisphere letter sets the sign even against a leading minus ("-10 30N"
            // is +10.5), and lower case is accepted.
            Assert.Equal(-10.5, Latitude.ParseAny("10 30 00S").Value, 9);
            Assert.Equal(10.5, Latitude.ParseAny("-10 30N").Value, 9);
            Assert.Equal(-75.5, Longitude.Parse("75.5 W").Item2, 9);
            Assert.Equal(-75.5, Longitude.ParseAny("75 30w").Value, 9);
            // Bounds are exclusive: 90 latitude and 180 longitude give null while 179 passes; 60
            // minutes and blank text also give null.
            Assert.Null(Latitude.ParseAny("90"));
            Assert.Equal(179.0, Longitude.ParseAny("179").Value);
            Assert.Null(Longitude.ParseAny("180 00 00"));
            Assert.Null(Latitude.ParseAny("10 60 00"));
            Assert.Null(Latitude.ParseAny("  "));
            // DdToDm gives unsigned degrees and minutes plus the hemisphere letter: -36.75 becomes
            // 36, 45.0, 'S'.
            Assert.Equal(Tuple.Create(36, 45.0, 'S'), Latitude.DdToDm(-36.75));
            Assert.Equal("10 6 0", Angle.FormatDeg(10.1, AngleFormat.DegMinSec, Inv));    // not 10 5 60
            // Below one degree the minus sign stays on a "0" degree field.
            Assert.Equal("-0 30 0", Latitude.Format(-0.5, AngleFormat.DegMinSec, Inv));
            Assert.Equal("-0 30", Longitude.Format(-0.5, AngleFormat.DegMin, Inv));
            // 15/60 + 36/3600 = 0.25 + 0.01 = 0.26, negated; "-0 30.6" is 30.6/60 = 0.51.
            Assert.Equal(-0.26, Latitude.ParseAny("-0 15 36").Value, 9);
            Assert.Equal(-0.51, Longitude.Parse("-0 30.6").Item2, 9);
            Assert.Equal(330.0, Angle.WrapRange360Deg(-30.0));
        }

        [Fact]
        public void ConversionsReportBadValuesAndUnits()
        {
            bool err;
            // 0 W has no finite dBm value, so 0.0 comes back with err set.
            Assert.Equal(0.0, Power.ConvertPower(0.0, "W", "dBm", out err));
            Assert.True(err);
            Power.ConvertPower(1.0, "W", "furlongs", out err);
            Assert.True(err);
            // Item2 is the success flag; a negative voltage cannot go to dBm.
            Assert.False(SignalStrength.Convert(-1.0, "uV", "dBm", null).Item2);
            var gain = AntennaGain.ConvertGain(1.0, "dBx", "dBd");
            Assert.False(gain.Item2);
            Assert.NotEmpty(gain.Item3);
            Assert.Throws<Tap7Exception>(() => Frequency.GetToMHzConversionFactor("THz"));
            Assert.Throws<ArgumentNullException>(() => Frequency.GetToMHzConversionFactor(null));
            // The number has to come before the unit; a bare number is returned as it is.
            Assert.Equal(-1.0, Length.Convert("ft 100", -1.0, "test"));
            Assert.Equal(5.0, Length.Convert("5", -1.0, "test"));
            // The string overload rounds through the format: "12.34" with "0.0" gives "12.3", and
            // text that is not a number comes back unchanged.
            Assert.Equal("12.3", Length.ConvertUnits("12.34", "m", "m", 1, "0.0", Inv));
            Assert.Equal("abc", Power.ConvertUnits("abc", "W", "dBm", 2, "0.00", Inv));
        }
    }
}
