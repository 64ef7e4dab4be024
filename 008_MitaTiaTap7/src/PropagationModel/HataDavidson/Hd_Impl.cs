/*
 * Computes a Hata/Davidson median path loss for one path. It first derives the transmitter height
 * above average terrain from the path elevations. It then builds the median loss L50 with
 * receiver-height and environment corrections chosen by CorrectionOption, and adds range, height
 * and frequency corrections. Finally it subtracts a frequency-and-distance term and clamps the
 * result at 0. HdPropagationModel keeps one instance per thread.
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

namespace MitaTia.Tap7.PropagationModel.HataDavidson {
  /// <summary>
  /// Implementation of Hd propagation model.
  /// </summary>
  sealed class Hd_Impl {
    /// <summary>
    /// Left empty; HataDavidson does no per-path preparation.
    /// </summary>
    public void InitializeForPath( IWgs84ConstantAzimuthPathBasic path, double txFrequency_MHz ) {
    }

    public double HataDavidson(
                IHdPropagationModelParameters modelParameters,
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
      //  Compute the propagation loss (Hata-Davidson)
      //  DWEST Version 2.22
      ////////////////////////////////////////////////////////////////////////////
      isError = false;
      errorNum = 0;
      errorMsg = string.Empty;

      // Distances are in km from here on, so 25000 m gives d = 25. Evaluate rejects non-positive
      // distances, which keeps the Log10(d) calls below defined.
      double d = studyPointDistance_m / 1.0e3; // convert m to km
      HdCorrectionOption urbMR = modelParameters.CorrectionOption;
      // Uses the height above mean sea level, because it is compared with terrain elevations.
      double ha = txAi.HeightMsl_m;
      
     

      
      var pathElevations = path.ElevationList;
      // transmitter height above the average terrain
      var hm = ha - AverageTerrainHeight.Calculate( path, pathElevations.Count, pathElevations, 3000.0, 16000.0 );
      // Limits hm to 20–2500 m before the logarithms. A transmitter 50 m below average terrain
      // (−50) becomes 20.
      if( hm < 20.0 ) {
        hm = 20.0;
      } else if( hm > 2500.0 ) {
        hm = 2500.0;
      }
      //  Check receiver antenna height
      if( rxAntennaHeightAgl_m <= 0.0 ) {
        // This is the only input check done here. It uses the same code, −3, as the Egli model.
        isError = true;
        errorNum = -3;
        errorMsg = "Receiver antenna height must be > 0";
        LogManager.GetCurrentClassLogger().Error(errorMsg);
        return 0;
      }
      //  Calculate median basic transMssion loss, L50
      double l50 = 69.55 + 26.16 * Math.Log10( tx.TxFrequency_MHz ) - 13.82 * Math.Log10( hm ) + ( 44.9 - 6.55 * Math.Log10( hm ) ) * Math.Log10( d );
      double temp = 0;
      // Only UrbanLarge takes the large-city receiver-height correction, and between 200 and
      // 400 MHz none is applied; the other options take the medium/small-city correction.
      if( urbMR == HdCorrectionOption.UrbanLarge ) {
        if( tx.TxFrequency_MHz >= 400.0 ) {
          temp -= 3.2 * Math.Pow( Math.Log10( 11.75 * rxAntennaHeightAgl_m ), 2.0 ) - 4.97;
        } else if( tx.TxFrequency_MHz <= 200.0 ) {
          temp -= 8.29 * Math.Pow( Math.Log10( 1.54 * rxAntennaHeightAgl_m ), 2.0 ) - 1.1;
        }
      } else {
        temp = temp - ( 1.1 * Math.Log10( tx.TxFrequency_MHz ) - 0.7 ) * rxAntennaHeightAgl_m
               + ( 1.56 * Math.Log10( tx.TxFrequency_MHz ) - 0.8 );
      }
      l50 = l50 + temp;
      // Compute median basic transmission loss corrections
      temp = 0;
      // Suburban and the open options add environment corrections, while both urban options add
      // nothing here. QuasiOpen is the Open correction plus 5 dB.
      if( urbMR == HdCorrectionOption.Suburban ) {
        temp = temp - 5.4 - 2.0 * Math.Pow( Math.Log10( tx.TxFrequency_MHz / 28.0 ), 2.0 );
      } else if( urbMR == HdCorrectionOption.QuasiOpen || urbMR == HdCorrectionOption.Open ) {
        temp = temp - 40.94 + 18.33 * Math.Log10( tx.TxFrequency_MHz ) - 4.78 * Math.Pow( Math.Log10( tx.TxFrequency_MHz ), 2.0 );
      }
      if( urbMR == HdCorrectionOption.QuasiOpen ) {
        temp += 5.0;
      }
      l50 = l50 + temp;
      var temp2 = 0.0;
      // Range corrections in two bands: the first grows beyond 20 km, and the second reduces loss
      // beyond 64.38 km. For d = 30 and hm = 121.92, the first is 0.5·10·0.62137 = 3.11 dB.
      if( d > 20.0 ) {
        temp2 = temp2 + ( 0.5 + 0.15 * Math.Log10( hm / 121.92 ) ) * ( d - 20.0 ) * 0.62137;
      }
      if( d > 64.38 ) {
        temp2 = temp2 - 0.174 * ( d - 64.38 );
      }
      l50 = l50 + temp2;
      var temp3 = 0.0;
      // Applies only when hm is above 300 m. Math.Abs keeps the term non-positive whether d is
      // below or above 9.98 km.
      if( hm > 300.0 ) {
        temp3 = temp3 - 0.00784 * Math.Abs( Math.Log10( 9.98 / d ) ) * ( hm - 300.0 );
      }
      l50 = l50 + temp3;
      // Applies at every distance. At 1500 MHz the logarithm is 0, so this term and the d > 40.238
      // term both vanish.
      var temp4 = -( tx.TxFrequency_MHz / 250.0 ) * Math.Log10( 1500.0 / tx.TxFrequency_MHz );
      if( d > 40.238 ) {
        temp4 = temp4 - 0.112 * Math.Log10( 1500.0 / tx.TxFrequency_MHz ) * ( d - 40.238 );
      }
      l50 = l50 + temp4;

      var temp5 = 32.5 + 20.0 * Math.Log10( tx.TxFrequency_MHz ) + 20.0 * Math.Log10( d );
      // For f = 100 MHz and d = 10 km, the subtracted term is 32.5 + 40 + 20 = 92.5 dB.
      l50 = l50 - temp5;
      // Negative results clamp to 0, as in the Egli model.
      l50 = Math.Max( 0.0, l50 );
      return l50;
    }
  }
}
