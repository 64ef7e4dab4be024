using MitaTia.Tap7.Geo.Extensions;

namespace MitaTia.Tap7.PropagationModel.Okumura
{
    /// <summary>
    /// Empirical field estimate built from a basic median field plus independently switched
    /// corrections.
    /// </summary>
    internal sealed class Ok_Impl
    {
        public void InitializeForPath(Geo.IWgs84ConstantAzimuthPathBasic path)
        {            
        }

        /// <summary>
        /// Returns the loss beyond free space in dB, clamped at zero: the free-space field less the
        /// basic median field with each enabled correction added in dB.
        /// </summary>
        public double Ok_Fld_Tap6(IOkPropagationModelParameters modelParameters, Infrastructure.Transmitter.ITransmitter tx, Infrastructure.Antenna.IAntennaInstallation txAi, double rxAntennaHeightAgl_m, Geo.IWgs84ConstantAzimuthPathBasic path, int numPathPointsToUse, double studyPointDistance_m, IFreespaceResult freespace)
        {
            // path.Elevation contains path displacement loss

            // Section 3.5.2 Effective Earth Curvature
            var pathWithEarthCurv = RF.Refraction.BendUp(modelParameters.EffectiveCurvature, path, numPathPointsToUse, studyPointDistance_m);

            // Section 3.5.3 Odyssey F7(d) calculation

            // Okumura doesn't indicate whether rx ant ht AGL  is calc from elevation w/earth curv bend up
            // or w/o. We do it here so part other Odyssey methods will use the earth curv bend up values.
            var rxElevation_w_respect_to_msl = path.LinearInterpolateElevationAlongPathAt(studyPointDistance_m);
            // Receiver height above sea level uses the unbent path elevation at the study point,
            // not the earth-curvature-adjusted profile.
            var rxAntennaHeightMsl_m        = rxElevation_w_respect_to_msl + rxAntennaHeightAgl_m;

            double hE_m;
            var txAntennaHeightMsl_m = txAi.HeightMsl_m;
            
            // Within 3 km the effective height is the direct antenna height difference; beyond
            // that it is measured against average terrain height along the path.
            if (studyPointDistance_m <= 3000)
            {
                hE_m = txAntennaHeightMsl_m - rxAntennaHeightMsl_m;
            }
            else
            {
                var hEterrAvg_m = RF.AverageTerrainHeight.Calculate(path, numPathPointsToUse, path.ElevationList);
                hE_m = txAntennaHeightMsl_m - hEterrAvg_m;
            }

            var pathLength_km = studyPointDistance_m / 1000.0;
            // ERP is converted from dBm to dBk so it can be added to the median field curve value.
            var freespaceErp_Bk = Common.Units.Power.ConvertPower(freespace.AzElErp_dBm, "dBm", "dBk");
            
            var f7_dB = OkBasicMedianFieldFigure41.Interpolate_dB(tx.TxFrequency_MHz, hE_m, pathLength_km) + freespaceErp_Bk;

            // Section 3.5.4 Odyssey K1 urban/suburban correction factor: rx ant adj 
            var rxAntennaAdj = 0.0;
            var area = modelParameters.AreaType;
            // The receiver antenna adjustment applies only to large and medium urban areas; other
            // areas keep 0 dB.
            if (area == OkAreaType.UrbanLarge || area == OkAreaType.UrbanMedium)
            {
                rxAntennaAdj = OkRxAntennaAdjFigure27.Interpolate_dB(tx.TxFrequency_MHz, rxAntennaHeightAgl_m, area);
            }

            // Section 3.5.5 Odyssey K2 correction factor for urban / suburban          
            var areaAdjust = 0.0;
            if (area != OkAreaType.Suburban) // suburban has no add'l correction
            {
                areaAdjust = OkAreaCorrectionFig20Fig22.Interpolate_dB(tx.TxFrequency_MHz, area);
            }

            // Section 3.5.7 Odyssey K3 correction factor for streets and buildings
            var streetAdjust = 0.0;
            var street = modelParameters.StreetType;
            if (street != OkStreetType.Free)
            {
                streetAdjust = OkStreetFigure18.Interpolate_dB(pathLength_km, street);
            }

            // Section 3.5.9 Odyssey K4 correction factor for path slope
            var slopeAdjust = 0.0;
            // Each correction below is added only when its option is set; disabled ones contribute
            // exactly 0 dB.
            if (modelParameters.AveragePathSlope)
            {
                slopeAdjust = OkSlope.Interpolate_dB(path, numPathPointsToUse, pathLength_km);
            }

            // Section 3.6.1 Mixed Land-Sea Path
            var seaAdjust = 0.0;
            if (modelParameters.MixedLandSea)
            {
                seaAdjust = OkMixedLandSeaFigure35.Interpolate_dB(path, numPathPointsToUse, pathLength_km, modelParameters.SeaLevelElevation_m);
            }

            // Section 3.6.2 Iso'lated ridge, Rolling Hills, Irregular Terrain Paths
            var terrainAdjust = 0.0;
            if (modelParameters.RollingHills)
            {
                var distFromRx_km = modelParameters.DistanceFromRx_m/1000.0;
                terrainAdjust = OkRollingHillsFigure28.Interpolate_dB(tx.TxFrequency_MHz, path, numPathPointsToUse, pathLength_km, distFromRx_km, modelParameters.LocationOnHills);
            }

            var isolatedRidgeAdjust = 0.0;
            if (modelParameters.IsolatedRidges)
            {
                // Ridge correction is the only one given the curvature-bent profile as well as the
                // raw path.
                isolatedRidgeAdjust = OkIsolatedRidgesFigure31.Interpolate_dB(numPathPointsToUse, path, pathWithEarthCurv, pathLength_km, txAntennaHeightMsl_m, rxElevation_w_respect_to_msl);
            }

            // Section 3.7.3	Percent of the Locations Predicted
            var locationPercentageAdjust = 0.0;
            if (modelParameters.PercentOfLocations)
            {
                locationPercentageAdjust = OkPercentOfLocationsFigure39.Interpolate_dB(tx.TxFrequency_MHz, modelParameters.AreaType, modelParameters.LocationPercentage);
            }

            var field_dBu = f7_dB + 
                      rxAntennaAdj + 
                      areaAdjust + 
                      streetAdjust + 
                      slopeAdjust + 
                      seaAdjust + 
                      terrainAdjust + 
                      isolatedRidgeAdjust +
                      locationPercentageAdjust;

            // A field above the free-space field gives 0 dB rather than a negative loss.
            var lossBeyondFreespace_dB = System.Math.Max(0.0, (freespace.FreespaceField_dBu - field_dBu));

            return lossBeyondFreespace_dB;
        }
    }
}
