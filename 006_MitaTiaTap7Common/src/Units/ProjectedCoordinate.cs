using System;

namespace MitaTia.Tap7.Common.Units
{
  /// <summary>
  /// Formats and parses projected coordinate values to a fixed count of decimals.
  /// </summary>
  public sealed class ProjectedCoordinate
  {
    public static int SignificantDigits { get { return 2; } }

    public static string FixedPointFormat { get; private set; }

    static ProjectedCoordinate()
    {
      // With SignificantDigits 2 this is "0.##": 3.456 -> "3.46", 3.0 -> "3".
      FixedPointFormat = "0." + new string('#', SignificantDigits);
    }

    /// <summary>
    /// Format the <paramref name="d"/> using the value of <see cref="FixedPointFormat"/> 
    /// and the specified <paramref name="formatProvider"/>.
    /// </summary>
    /// <param name="d">H/N/V/D value to format.</param>
    /// <param name="formatProvider">Instance of an <see cref="IFormatProvider"/> object that 
    ///   supplies culture-specific formatting information.</param>
    /// <returns>String representation of <paramref name="d"/>, or 
    /// <see cref="string.Empty"/> if <paramref name="d"/> was <see langword="null"/>.
    /// </returns>
    public static String Format(double? d, IFormatProvider formatProvider)
    {
      return (!d.HasValue) ? string.Empty : d.Value.ToString(FixedPointFormat, formatProvider);
    }

    /// <summary>
    /// Convert the specified <paramref name="str"/> to a value that can be used in
    /// a .H/.N/.V/.D file.
    /// If the <paramref name="str"/> could not be converted, return <see langword="null"/>.
    /// </summary>
    /// <param name="str">The string to be converted.</param>
    /// <returns>The converted value, or <see langword="null"/> on failure.</returns>
    public static double? Parse(string str)
    {
      // Uses the current culture and returns null for null, blank or unparsable text rather than
      // throwing.
      double d;
      if (Double.TryParse(str, out d))
        return d;
      return null;
    }
  }
}
