/*
 * Modis land cover classes coded 0 to 16 without gaps, plus 254 Unclassified and 255 FillValue, so
 * every value fits a byte.
 */
namespace MitaTia.Tap7.Geo
{
    public enum ModisLandCover
    {
        Water = 0,
        EvergreenNeedleleafForest = 1,
        EvergreenBroadleafForest = 2,
        DeciduousNeedleleafForest = 3,
        DeciduousBroadleafForest = 4,
        MixedForest = 5,
        ClosedShrublands = 6,
        OpenShrublands = 7,
        WoodySavannas = 8,
        Savannas = 9,
        Grassland = 10,
        PermanentWetland = 11,
        Croplands = 12,
        UrbanBuiltUp = 13,
        CroplandNaturalVegetationMosaic = 14,
        SnowAndIce = 15,
        BarrenOrSparselyVegetated = 16,
        /// <summary>
        /// Values 17 to 253 have no member.
        /// </summary>
        Unclassified = 254,
        FillValue = 255
    }
}
