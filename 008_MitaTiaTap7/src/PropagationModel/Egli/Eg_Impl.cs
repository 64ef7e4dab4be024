/*
 * Computes an Egli-style path loss in dB from the study point distance and the two antenna heights
 * above ground. Bad inputs are reported through the out error fields instead of by throwing.
 * EgPropagationModel keeps one instance per thread and calls Egli for each evaluated path.
 */
using System;

using MitaTia.Tap7.Domain;
using MitaTia.Tap7.Infrastructure.Antenna;
using MitaTia.Tap7.Geo;
using NLog;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.RF;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Infrastructure.Transmitter;
using MitaTia.Tap7.Study;

namespace MitaTia.Tap7.PropagationModel.Egli {
  /// <summary>
  /// Implementation of Eg propagation model.
  /// </summary>
  sealed class Eg_Impl {
    /// <summary>
    /// Left empty; Egli does no per-path preparation.
    /// </summary>
    public void InitializeForPath( IWgs84ConstantAzimuthPathBasic path, double txFrequency_MHz ) {
    }
    public double Egli(
      IEgPropagationModelParameters modelParameters,
      ITransmitter tx,
      IAntennaInstallation txAi,
      double rxAntennaHeightAgl_m,
      IWgs84ConstantAzimuthPathBasic path,
      int numPathPointsToUse,
      double studyPointDistance_m,
      out bool isError,
      out int errorNum,
      out string errorMsg )
    {
      ////////////////////////////////////////////////////////////////////////////
      //  Compute the propagation loss (Egli)
      //  DWEST Version 10.0
      ////////////////////////////////////////////////////////////////////////////
      isError = false;
      errorNum = 0;
      errorMsg = string.Empty;

      // Each failed check sets isError, a distinct negative errorNum (-1, -2 or -3), and a
      // message, logs it, and returns 0. Because a clamped result is also 0, callers must check
      // isError.
      if( studyPointDistance_m <= 0 ) {
        isError = true;
        errorNum = -1;
        errorMsg = "Study point distance must be > 0";
        LogManager.GetCurrentClassLogger().Error(errorMsg);
        return 0;
      }
      var ty = txAi.HeightAgl_m;
      if( ty <= 0 ) {
        isError = true;
        errorNum = -2;
        errorMsg = "Transmitter antenna height must be > 0";
        LogManager.GetCurrentClassLogger().Error(errorMsg);
        return 0;
      }

      //  Check receiver antenna height
      if( rxAntennaHeightAgl_m <= 0 ) {
        isError = true;
        errorNum = -3;
        errorMsg = "Receiver antenna height must be > 0";
        LogManager.GetCurrentClassLogger().Error(errorMsg);
        return 0;
      }

      // For 10000 m, 30 m and 10 m: 20·log10(10000) = 80 and 20·log10(300) = 49.54, so the loss is
      // 30.46 dB.
      var lossdB = 20 * Math.Log10( studyPointDistance_m ) - 20.0 * Math.Log10( ty * rxAntennaHeightAgl_m );
      // Negative results clamp to 0. For 100 m with the same heights, 40 − 49.54 = −9.54 is
      // returned as 0.
      lossdB = Math.Max( 0.0, lossdB );
      return lossdB;
    }
  }
}
