/*
 * Nlcd 2011 land cover codes, the code set named by ILulcEncoding's ToNlcd2011 and FromNlcd2011,
 * which work on bytes.
 */
namespace MitaTia.Tap7.Geo
{
    public enum Nlcd2011LandCoverClassification
    {
        /// <summary>
        /// All values lie from 0 to 255, so each fits a byte; a byte outside the listed codes, such
        /// as 60, casts to an unnamed value.
        /// </summary>
        NotAvailable = 0,
        Water = 10,
        OpenWater = 11,
        PerennialIceSnow = 12,
        Developed = 20,
        DevelopedOpenSpace = 21,
        DevelopedLowIntensity = 22,
        DevelopedMediumIntensity = 23,
        DevelopedHighIntensity = 24,
        Barren = 30,
        BarrenLandRockSandClay = 31,
        UnconsolidatedShore = 32,
        Forest = 40,
        ForestDeciduous = 41,
        ForestEvergreen = 42,
        ForestMixed = 43,
        Shrubland = 50,
        ScrubDwarf = 51,
        ScrubShrub = 52,
        Herbaceous = 70,
        HerbaceousGrassland = 71,
        HerbaceousSedge = 72,
        Lichens = 73,
        Moss = 74,
        PlantedCultivated = 80,
        PastureHay = 81,
        CultivatedCrops = 82,
        WoodyWetlands = 90,
        PalustrineForestedWetland = 91,
        PalustrineScrubShrubWetland = 92,
        EstuarineForestedWetland = 93,
        EstuarineScrubShrubWetland = 94,
        EmergentHerbaceousWetlands = 95,
        PalustrineEmergentWetlandPersistent = 96,
        EstuarineEmergentWetland = 97,
        PalustrineAquaticBed = 98,
        EstuarineAquaticBed = 99,
        /// <summary>
        /// MissingData takes the top byte value, 255.
        /// </summary>
        MissingData = 255
    }
}
