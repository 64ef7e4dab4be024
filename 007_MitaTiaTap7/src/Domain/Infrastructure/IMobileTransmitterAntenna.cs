/*
 * Mobile transmit antenna: height with units and a reference flag, AGL and MSL height helpers that
 * take an elevation, optional gain, and Erp with units and a calculated flag.
 */
namespace MitaTia.Tap7.Domain.Infrastructure
{
   public interface IMobileTransmitterAntenna
   {
      double TxHeight_m { get; }
      double TxHeight { get; set; }
      string TxHeightUnits { get; set; }
      bool TxIsAglReferencedHeight { get; set; }
      double TxCalcHeightMsl_m( double elevation_m );
      double TxCalcHeightAgl_m( double elevation_m );
      double? TxAntennaGain_dBd { get; set; }
      double? TxErp { get; set; }
      string TxErpUnits { get; set; }
      bool TxIsErpCalculated { get; set; }
   }
}
