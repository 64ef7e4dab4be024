/*
 * Converts signal-strength readings between the voltage units uV and mV and the decibel units
 * dBuV, dBmV, dBm and dBW. Convert reduces any input to two linked levels, dBuV and dBm, which are
 * related through the receiver impedance (50 ohms when none is given). It then reads the requested
 * unit off one of them. It returns a tuple of the value, a success flag and an error message; on
 * failure the value is the unconverted input. ConvertUnits parses text, calls Convert, and rounds
 * and reformats the value.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace MitaTia.Tap7.Common.Units
{
  public sealed class SignalStrength
  {
    public const String uV = "uV";
    public const String mV = "mV";
    public const String dBmV = "dBmV";
    public const String dBuV = "dBuV";
    public const String dBm = "dBm";
    public const String dBW = "dBW";

    /// <summary>
    /// Linear voltage units, which Convert takes the logarithm of and so rejects at zero or below.
    /// </summary>
    private static readonly String[] _volts = new[]{uV,
                                                   mV};

    /// <summary>
    /// This is the single unit list. If you add/change a unit you have to do it ONLY here.
    /// </summary>
    private static readonly IList<String> SupportedSignalStrengthUnitsList = new List<string>{uV,
                                                                                              mV,
                                                                                              dBuV,
                                                                                              dBmV,
                                                                                              dBm,
                                                                                              dBW};

    /// <summary>
    /// A null signalstrength with a voltage unit is invalid, since a lifted comparison with null is
    /// false; with a decibel unit any value, null included, passes. Units are trimmed and then
    /// matched with exact case.
    /// </summary>
    public static bool IsValid(double? signalstrength, String units)
    {
      units = !String.IsNullOrWhiteSpace(units) ? units.Trim() : string.Empty;
      bool isValid = SupportedUnits.Contains(units);
      if(isValid && _volts.Contains(units, StringComparer.OrdinalIgnoreCase))
      {
        isValid = (signalstrength >= 0);
      }

      return isValid;
    }

    public static IEnumerable<String> SupportedUnits 
    { 
      get { return SupportedSignalStrengthUnitsList; } 
    }
    
    public static String DefaultUnits 
    {
      get { return dBm; }
    }

    public static bool AreUnitsSupported(String units)
    {
      var inputIsNotNull = !String.IsNullOrWhiteSpace(units);
      // Matched case-insensitively without trimming; Equals with null units returns false, so null
      // does not throw here.
      var unitsAreSupported = SupportedSignalStrengthUnitsList.Any(u => u.Equals(units, StringComparison.OrdinalIgnoreCase));
      var areSupported = inputIsNotNull && unitsAreSupported;

      return areSupported;
    }

    /// <summary>
    /// Both levels are filled in for every supported input unit, so any output unit needs only one
    /// offset or power; failures return (ss, false, message) and are logged.
    /// </summary>
    public static Tuple<double, bool, string> Convert( double ss, 
                                                       string inUnits,
                                                       string outUnits,
                                                       Nullable<double> rxImpedance_Ohms )
    {
      // A null impedance defaults to 50 ohms.
      double imp = (rxImpedance_Ohms.HasValue) ? rxImpedance_Ohms.Value : 50.0;

      double sourceVal;
      double dBuVal = 0;
      double dBmVal = 0;


      // An unknown input unit falls to the default case and is reported as a failure.
      switch(SupportedSignalStrengthUnitsList.FirstOrDefault(s => s.Equals(inUnits, StringComparison.OrdinalIgnoreCase)))
      {
        case uV:
          if(ss <= 0)
          {
            string errMsg = string.Format("Invalid signal strength <= 0: {0} {1}", ss, inUnits);
            var logger = NLog.LogManager.GetCurrentClassLogger();
            logger.Error(errMsg);
            return new Tuple<double, bool, string>(ss, false, errMsg);
          }

          sourceVal = ss;
          // Voltage converts to decibels with 20·log10 because power goes as voltage squared: 1000
          // uV gives 60 dBuV.
          dBuVal = 20 * System.Math.Log10(sourceVal);
          dBmVal = Convert_dBuV_to_dBm( dBuVal, imp );
          break;
        case mV:
          if(ss <= 0)
          {
            string errMsg = string.Format("Invalid signal strength <= 0: {0} {1}", ss, inUnits);
            var logger = NLog.LogManager.GetCurrentClassLogger();
            logger.Error(errMsg);
            return new Tuple<double, bool, string>(ss, false, errMsg);
          }

          // Scaling to uV lets the uV formula apply, so 1 mV also gives 60 dBuV.
          sourceVal = ss * 1000;    // convert mV to uV
          dBuVal = 20 * System.Math.Log10(sourceVal);
          dBmVal = Convert_dBuV_to_dBm(dBuVal, imp);
          break;
        case dBuV:
          dBuVal = ss;
          dBmVal = Convert_dBuV_to_dBm( dBuVal, imp );
          break;
        case dBmV:
          // 1 mV is 1000 uV, which is 60 dB above 1 uV.
          dBuVal = ss + 60;    // convert dBmV to dBuV
          dBmVal = Convert_dBuV_to_dBm( dBuVal, imp );
          break;
        case dBm:
          dBmVal = ss;
          dBuVal = Convert_dBm_to_dBuV( dBmVal, imp );
          break;
        case dBW:
          // 1 W is 1000 mW, which is 30 dB above.
          dBmVal = ss + 30;    // convert dBW to dBm
          dBuVal = Convert_dBm_to_dBuV( dBmVal, imp );
          break;
        default:
          {
            string errMsg = string.Format("Unsupported input units: {0}", inUnits);
            var logger = NLog.LogManager.GetCurrentClassLogger();
            logger.Error(errMsg);
            return new Tuple<double, bool, string>(ss, false, errMsg);
          }
      }

      // Generate output
      double newSsValue = ss;
      switch(SupportedSignalStrengthUnitsList.FirstOrDefault(s => s.Equals(outUnits, StringComparison.OrdinalIgnoreCase)))
      {
        case uV:
          // Inverse of 20·log10: 60 dBuV gives 10^3 = 1000 uV; Pow reaches zero only by
          // underflowing on very negative dBuV, which the check then rejects.
          newSsValue = System.Math.Pow( 10, dBuVal / 20);
          if (newSsValue <= 0)
          {
            string errMsg = string.Format("Invalid output signal strength <= 0: {0} {1} for input {2} {3}", newSsValue, outUnits, ss, inUnits);
            var logger = NLog.LogManager.GetCurrentClassLogger();
            logger.Error(errMsg);
            return new Tuple<double, bool, string>(ss, false, errMsg);
          }
          break;
        case mV:
          newSsValue = System.Math.Pow( 10, dBuVal / 20);
          if (newSsValue <= 0)
          {
            string errMsg = string.Format("Invalid output signal strength <= 0: {0} {1} for input {2} {3}", newSsValue, outUnits, ss, inUnits);
            var logger = NLog.LogManager.GetCurrentClassLogger();
            logger.Error(errMsg);
            return new Tuple<double, bool, string>(ss, false, errMsg);
          }
          newSsValue = newSsValue / 1000;    // convert uV to MilliVolt
          break;
        case dBuV:
          newSsValue = dBuVal;
          break;
        case dBmV:
          newSsValue = dBuVal - 60;
          break;
        case dBm:
          newSsValue = dBmVal;
          break;
        case dBW:
          newSsValue = dBmVal - 30;
          break;
      }

      return new Tuple<double, bool, string>(newSsValue, true, string.Empty);
    }

    /// <summary>
    /// Power from a voltage V in uV across rxImp is V²/R, so in dBm it is 20·log10(V) - 10·log10(R)
    /// - 120 + 30; since 20·log10(sqrt(R)) equals 10·log10(R), this gives the -90. With 50 ohms the
    /// total offset is about 106.99, so 60 dBuV gives about -46.99 dBm.
    /// </summary>
    private static double Convert_dBuV_to_dBm( double dbuv, double rxImp )
    {
      return dbuv - 20 * System.Math.Log10(System.Math.Sqrt(rxImp)) - 90;
    }

    /// <summary>
    /// Exact inverse of Convert_dBuV_to_dBm for the same impedance.
    /// </summary>
    private static double Convert_dBm_to_dBuV( double dbm, double rxImp )
    {
      return dbm + 20 * System.Math.Log10(System.Math.Sqrt(rxImp)) + 90;
    }
  

    public static string ConvertUnits(String inValueStr,
                                      String oldUnits,
                                      String newUnits,
                                      Nullable<double> rxImpedance_Ohms,
                                      int iRoundDigits,
                                      String format,
                                      IFormatProvider formatter )
    {
      Double inValue;
      Double outValue;

      // Returns inValueStr unchanged when any string is blank or the value does not parse;
      // otherwise Item1 is used whatever the success flag, so a failed conversion formats the
      // rounded input value.
      if (String.IsNullOrWhiteSpace(inValueStr) ||
          String.IsNullOrWhiteSpace(oldUnits)   ||
          String.IsNullOrWhiteSpace(newUnits))
        return inValueStr;

      if (!Double.TryParse(inValueStr, NumberStyles.Float | NumberStyles.AllowThousands, formatter, out inValue))
        return inValueStr;

      var result = Convert(inValue, oldUnits, newUnits, rxImpedance_Ohms);
      outValue = result.Item1;

      // Rounding first limits the decimals that format can show.
      outValue = System.Math.Round(outValue, iRoundDigits);

      string outValStr = outValue.ToString(format, formatter);

      return outValStr;
    }

    /// <summary>
    /// Same as above, using the calling thread's current culture.
    /// </summary>
    public static string ConvertUnits(String inValueStr,
                                      String oldUnits,
                                      String newUnits,
                                      Nullable<double> rxImpedance_Ohms,
                                      int iRoundDigits,
                                      String format)
    {
      return ConvertUnits(inValueStr,
                          oldUnits,
                          newUnits,
                          rxImpedance_Ohms,
                          iRoundDigits,
                          format,
                          System.Threading.Thread.CurrentThread.CurrentCulture);
    }
  
  }  // SignalStrength
}  // MitaTia.Tap7.Common.Units
