using System;
using System.Linq;
using MitaTia.Tap7.Domain;
using MitaTia.Tap7.Domain.Geo;
using MitaTia.Tap7.Common;
using MitaTia.Tap7.Common.Utility.Extensions;
using NLog;

namespace MitaTia.Tap7.Geo
{
    /// <summary>
    /// Provides useful geo-spatial data functionality to the Core module.
    /// </summary>
    public sealed class GeoHelper
    {
        private readonly IGeoModule _geoModule;

        /// <summary>
        /// Initializes a new instance of the <see cref="GeoHelper"/> class.
        /// </summary>
        /// <param name="geoModule">The geo module.</param>
        /// <exception cref="ArgumentNullException">Raised if geoModule is null.</exception>
        public GeoHelper(IGeoModule geoModule)
        {
            geoModule.ThrowIfNull();
            _geoModule = geoModule;
        }

        /// <summary>
        /// Calculates a constant-azimuth path between two sites, assuming the WGS84 ellipsoid model.
        /// </summary>
        /// <param name="txSite">The endpoint site position (TX site).</param>
        /// <param name="rxSite">The endpoint site position (RX site).</param>
        /// <param name="step_m">The step size in positive real meters.</param>
        /// <returns></returns>
        public IWgs84ConstantAzimuthPath CalculatePath(IGeodeticPosition txSite, IGeodeticPosition rxSite, Double step_m)
        {
            txSite.ThrowIfNull();
            rxSite.ThrowIfNull();

            // create coordinate from input tx site query
            var txCoord = _geoModule.SpatialReferenceFactory.CreateCoordinate(txSite.XCoordinate, txSite.YCoordinate, txSite.Epsg);
            // A coordinate that cannot be created returns null rather than throwing, so callers
            // must check the result.
            if (txCoord == null)
            {
                LogManager.GetCurrentClassLogger().Warn
                    ("Failed to create coordinate for tx site x={0}, y={1}, epsg={2}", txSite.XCoordinate, txSite.YCoordinate, txSite.Epsg);
                return null;
            }

            // create coordinate from input rx site query
            var rxCoord = _geoModule.SpatialReferenceFactory.CreateCoordinate(rxSite.XCoordinate, rxSite.YCoordinate, rxSite.Epsg);
            if (rxCoord == null)
            {
                LogManager.GetCurrentClassLogger().Warn
                    ("Failed to create coordinate for rx site x={0}, y={1}, epsg={2}", rxSite.XCoordinate, rxSite.YCoordinate, rxSite.Epsg);
                return null;
            }

            // Both ends become WGS84 points before the path is built, whatever EPSG each input
            // used. step_m is passed on unchecked.
            var srcSite = new Wgs84Point(txCoord);
            var dstSite = new Wgs84Point(rxCoord);
            var path = new Wgs84ConstantAzimuthPath(srcSite, dstSite, step_m);
            return path;
        }
    }
}
