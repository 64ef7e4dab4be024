/*
 * Nlcd 1992 land cover codes grouped by tens digit, e.g. ForestDeciduous = 41 to ForestMixed = 43,
 * with 255 for missing data.
 */
namespace MitaTia.Tap7.Geo
{
    public enum Nlcd1992LandCoverClassification
    {
        /// <summary>
        /// No member is zero, so the enum's default value has no name here, unlike NotAvailable = 0
        /// in the 2001 to 2011 enums.
        /// </summary>
        OpenWater = 11,
        PerennialIceSnow = 12,
        LowIntensityResidential = 21,
        HighIntensityResidential = 22,
        CommercialIndustrialTransportation = 23,
        BareRockSandClay = 31,
        QuarriesStripMinesGravelPits = 32,
        TransitionalBarren = 33,
        ForestDeciduous = 41,
        ForestEvergreen = 42,
        ForestMixed = 43,
        Shrubland = 51,
        OrchardsVineyardsOther = 61,
        HerbaceousGrassland = 71,
        PastureHay = 81,
        RowCrops = 82,
        SmallGrains = 83,
        Fallow = 84,
        UrbanRecreationalGrasses = 85,
        WoodyWetlands = 91,
        EmergentHerbaceousWetlands = 92,
        MissingData = 255
    }
}
