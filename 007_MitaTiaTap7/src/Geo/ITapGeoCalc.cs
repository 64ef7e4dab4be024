/*
 * Gives metres per degree of latitude and of longitude at a given latitude.
 */
namespace MitaTia.Tap7.Geo
{
    public interface ITapGeoCalc
    {
        double CalcMetersPerDegLatitude(double latitude_deg);

        double CalcMetersPerDegLongitude(double latitude_deg);
    }
}
