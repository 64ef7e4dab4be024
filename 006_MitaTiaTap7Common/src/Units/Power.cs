/*
 * Converts a power value between mW, W, KW and the decibel units dBm, dBW and dBK by first
 * reducing it to watts and then expressing those watts in the target unit. _supportedUnits lists
 * the accepted spellings, and _watts lists the linear units whose values must be positive.
 * ConvertUnits wraps ConvertPower for text: it parses, converts, rounds and reformats, and returns
 * the input unchanged when it is blank or cannot be parsed.
 */
using System;
using System.Globalization;
using System.Linq;
using NLog;

namespace MitaTia.Tap7.Common.Units
{
  public sealed class Power
  {
    /// <summary>
    /// Canonical unit spellings; the conversion switches map a case-insensitive match back to one
    /// of these so that their case labels compare equal.
    /// </summary>
    private static readonly String[] _supportedUnits = new String[]{"W",
                                                                    MW,
                                                                    KW,
                                                                    DBM,
                                                                    DBW,
                                                                    DBK};

    public const String W  = "W";
    public const String KW = "KW";
    public const String MW = "mW";
    public const String DBM = "dBm";
    public const String DBW = "dBW";
    public const String DBK = "dBK";

    /// <summary>
    /// Linear units; their values must be positive because converting them to decibels takes a
    /// logarithm.
    /// </summary>
    private static readonly String[] _watts = new String[]{ W, KW, MW };

    public static bool IsValid(double power, String units)
    {
      // Blank or null units become empty and fail; other units are trimmed and then matched with
      // exact case, so "kw" is rejected while "KW" passes.
      units = !String.IsNullOrWhiteSpace(units) ? units.Trim() : string.Empty;
      bool isValid = _supportedUnits.Contains(units);
      if(isValid && _watts.Contains(units, StringComparer.OrdinalIgnoreCase))
      {
        // Decibel values may be zero or negative; only linear units need power > 0.
        isValid = (power > 0);
      }

      return isValid;
    }

    public static double ConvertPower( double power,
                                       String sCurUns,
                                       String sNewUns )
    {
      bool bError;

      return ConvertPower(power, sCurUns, sNewUns, out bError);
    }
    public static double ConvertPower( double power,
                                       String sCurUns,
                                       String sNewUns,
                                       out bool bError )
    {
      bError = false;
      double dNewPower;
      double dWatts;
      
      // A null unit string throws on Trim.
      sCurUns = sCurUns.Trim();

      // This is checked before the unit lookup, so a non-positive linear value sets bError and
      // returns 0 whatever the target unit.
      if(_watts.Contains(sCurUns, StringComparer.OrdinalIgnoreCase) && (power <= 0) )
      {
        NLog.LogManager.GetCurrentClassLogger().Error("ConvertPower value {0} from {1} to {2}: value is less than zero and watts", power, sCurUns, sNewUns);
        bError = true;
        return 0;
      }

      // Maps, for example, "DBM" to the "dBm" constant so the case labels match; an unknown unit
      // yields null and reaches default.
      switch ( _supportedUnits.FirstOrDefault( s => s.Equals(sCurUns, StringComparison.OrdinalIgnoreCase) ) )
      {
        case MW:                    // mW
          dWatts = power;
          dWatts = dWatts / 1000;
          break;

        case W:                   // W
          dWatts = power;
          break;

        case KW:                  // KW
          dWatts = power;
          dWatts = dWatts * 1000;
          break;

        case DBM:                  // dBm
          dWatts = power;
          // 10^(dBm/10) is in milliwatts, so divide by 1000 for watts: 20 dBm gives 0.1 W.
          dWatts = System.Math.Pow(10, dWatts / 10) / 1000;
          break;

        case DBW:                   // dBW
          dWatts = power;
          dWatts = System.Math.Pow(10, (dWatts + 30) / 10) / 1000;
          break;

        case DBK:                     // dBK
          dWatts = power;
          // dBK is 60 dB above dBm, so 0 dBK gives 1000 W.
          dWatts = System.Math.Pow(10, (dWatts + 60 ) /10 ) / 1000;
          break;

        default:
          NLog.LogManager.GetCurrentClassLogger().Error("ConvertPower unknown input units {0}", sCurUns);
          bError = true;
          return 0;
      }

      sNewUns = sNewUns.Trim();
      switch ( _supportedUnits.FirstOrDefault( s => s.Equals(sNewUns, StringComparison.OrdinalIgnoreCase) ))
      {
        case MW:                      // mW
          dNewPower = dWatts * 1000;
          break;

        case W:                       // W
          dNewPower = dWatts;
          break;

        case KW:                      // KW
          dNewPower = dWatts / 1000;
          break;

        case DBM:                     // dBm
          // Log(x)/Log(10) is log10, so 0.1 W gives -10 + 30 = 20 dBm.
          dNewPower = 10 * (System.Math.Log(dWatts) / System.Math.Log(10)) + 30;
          break;
                  
        case DBW:                     // dBW
          dNewPower = 10 * (System.Math.Log(dWatts) / System.Math.Log(10));
          break;
        
        case DBK:                     //dBK
          dNewPower = 10 * (System.Math.Log(dWatts) / System.Math.Log(10)) - 30;
          break;

        default:
          NLog.LogManager.GetCurrentClassLogger().Error("ConvertPower unknown output units {0}", sNewUns);
          bError = true;
          dNewPower = 0;
          break;
      }

      return dNewPower;
    }

    #region Converter
    public static String[] SupportedUnits
    {
      get { return _supportedUnits; }
    }
    
    public static String DefaultUnits
    {
      get { return W; }
    }

    public static bool AreUnitsSupported( String units )
    {
      bool bRet = ( (!String.IsNullOrWhiteSpace( units )) &&
                    SupportedUnits.Any(u => u.Equals(units, StringComparison.OrdinalIgnoreCase)));

      return bRet;
    }

    public static string ConvertUnits(String inValueStr,
                                      String oldUnits,
                                      String newUnits,
                                      int iRoundDigits,
                                      String format,
                                      IFormatProvider formatter )
    {
      Double inValue;

      if (String.IsNullOrWhiteSpace(inValueStr) ||
          String.IsNullOrWhiteSpace(oldUnits)   ||
          String.IsNullOrWhiteSpace(newUnits))
        return inValueStr;
      // Parsing with Float and AllowThousands under formatter accepts exponents and group
      // separators, such as "1,000" in an en-US culture.
      if (!Double.TryParse(inValueStr, NumberStyles.Float | NumberStyles.AllowThousands, formatter, out inValue))
        return inValueStr;

      // The overload without an error flag returns 0 for unsupported or invalid units, and that 0
      // is formatted.
      var converted = ConvertPower(inValue, oldUnits, newUnits);

      // Rounds before formatting; "20" from dBm to W with 3 digits gives 0.1.
      converted = System.Math.Round(converted, iRoundDigits);
      string outValStr = converted.ToString(format, formatter);

      return outValStr;
    }

    /// <summary>
    /// Same as above, using the calling thread's current culture.
    /// </summary>
    public static string ConvertUnits(String inValueStr,
                                      String oldUnits,
                                      String newUnits,
                                      int iRoundDigits,
                                      String format )
    {
      return ConvertUnits(inValueStr,
                          oldUnits,
                          newUnits,
                          iRoundDigits,
                          format,
                          System.Threading.Thread.CurrentThread.CurrentCulture);
    }
    #endregion

  }  // Power
}  // MitaTia.Tap7.Common.Units
