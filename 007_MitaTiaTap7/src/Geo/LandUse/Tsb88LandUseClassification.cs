/*
 * Eleven Tsb88 land use classes numbered 0 to 10 without gaps, small enough for the byte
 * Tsb88Equivalent on ILandUseValueDescriptor.
 */
namespace MitaTia.Tap7.Geo.LandUse
{
    public enum Tsb88LandUseClassification
    {
        None0 = 0,
        OpenLand = 1,
        Agricultural = 2,
        Rangeland = 3,
        Water = 4,
        ForestLand = 5,
        Wetland = 6,
        Residential = 7,
        MixedUrbanBuildings = 8,
        CommercialIndustrial = 9,
        SnowAndIce = 10
    }
}
