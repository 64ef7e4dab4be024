/*
 * Exposes read-only connection strings, one each for the fixed facility, mobile facility, antenna,
 * transmission line, elevation catalog, land use catalog and template databases.
 */
namespace MitaTia.Tap7.Domain
{
   public interface IDatabaseSettings : ISettings
   {
      string FixedFacilityDbConnectionString { get; }
      string MobileFacilityDbConnectionString { get; }
      string AntennaDbConnectionString { get; }
      string TransmissionLineDbConnectionString { get; }
      string ElevationCatalogDbConnectionString { get; }
      string LandUseCatalogDbConnectionString { get; }
      string TemplateDbConnectionString { get; }
   }
}
