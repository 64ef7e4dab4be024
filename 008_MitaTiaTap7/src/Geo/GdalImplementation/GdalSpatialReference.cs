/*
 * Wraps a GDAL/OSR SpatialReference as the program's spatial-reference type, adding a name, a
 * category, the owning factory and valid X and Y coordinate ranges. CreateFromSpatialReference
 * picks those ranges and a default category from whether OSR reports the reference as projected.
 * It then calls the constructor, which checks every argument and decodes the EPSG code. The
 * wrapped OSR object is reached only through the explicit IGdalSpatialReference member, and
 * CreateTransformFrom accepts only references implementing that interface. Disposal releases the
 * wrapped object, so this class owns it.
 */
using System;
using System.Text;
using NLog;
using OSGeo.GDAL;
using OSGeo.OSR;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.Common;

namespace MitaTia.Tap7.Geo.GdalImplementation
{
    internal class GdalSpatialReference: IGdalSpatialReference
    {
        readonly SpatialReference _osrSrs;

        internal GdalSpatialReference(SpatialReference srs, string category, string name, ISpatialReferenceFactory factory,
            NumericRange<double> xrange, NumericRange<double> yrange)
        {
            srs.ThrowIfNull("srs");
            category.ThrowIfNull("category");
            name.ThrowIfNull("name");
            factory.ThrowIfNull("factory");
            xrange.ThrowIfNull("xrange");
            yrange.ThrowIfNull("yrange");

            _osrSrs = srs;
            Category = category;
            Name = name;
            Factory = factory;
            XRange = xrange;
            YRange = yrange;

            // Runs last so Name is already set for the warnings that DecodeEpsg logs.
            DecodeEpsg();
        }
        
        public static GdalSpatialReference CreateFromSpatialReference(SpatialReference sr, ISpatialReferenceFactory factory,
            string name, string category)
        {
            NumericRange<double> xrange, yrange;
            string cat;
            // OSR returns an int where 0 means not projected. Geographic and any other
            // non-projected reference therefore get longitude/latitude ranges and the geographic
            // category.
            if (sr.IsProjected() == 0)
            {
                xrange = Tap7.Common.Ranges.Longitude_deg;
                yrange = Tap7.Common.Ranges.Latitude_deg;
                cat = Tap7.Properties.Resources.SrsCat_Geographic;
            }
            else
            {
                xrange = Tap7.Common.Ranges.XProjected_m;
                yrange = Tap7.Common.Ranges.YProjected_m;
                cat = Tap7.Properties.Resources.SrsCat_Projected;
            }
            // A non-empty caller category overrides the default, but the ranges still follow the
            // projected test above.
            if(!string.IsNullOrEmpty(category)) cat = category;
            var osrSrs = new GdalSpatialReference(sr, cat, name, factory, xrange, yrange);
            return osrSrs;
        }

        /// <summary>
        /// Explicit implementation: the OSR object is reachable only through an
        /// IGdalSpatialReference reference, not from this class's public surface.
        /// </summary>
        SpatialReference IGdalSpatialReference.OsrSrs
        {
            get { return _osrSrs; }
        }

        public string Name
        {
            get; protected set;
        }
        public string Category
        {
            get; protected set;
        }
        public string WellKnownText
        {
            get
            {
                string s;
                // Exported fresh on each read; the 0 argument asks OSR not to simplify the WKT.
                _osrSrs.ExportToPrettyWkt(out s, 0);
                return s;
            }
        }
        public int EpsgCode
        {
            get; private set;
        }
        public ICoordinate CreateCoordinate()
        {
            return CreateCoordinate(0.0, 0.0);
        }
        public ICoordinate CreateCoordinate(double x, double y)
        {
            // The new coordinate keeps a reference to this spatial reference.
            var c = new GdalGeoCoordinate(this);
            c.X = x;
            c.Y = y;
            return c;
        }
        public ISpatialReferenceFactory Factory
        {
            get; protected set;
        }

        public ICoordinateTransform CreateTransformFrom(ISpatialReference fromSr)
        {
            fromSr.ThrowIfNull("fromSr");

            // Only GDAL-backed references can be converted. Any other implementation gets an
            // ArgumentException rather than a null result.
            var gr = fromSr as IGdalSpatialReference;
            if(gr == null)
                throw new ArgumentException("From spatial system is not GDAL-based", "fromSr");

            // The transform runs from fromSr into this reference.
            var tr = new GdalCoordinateTransform(gr, this);
            return tr;
        }
        public NumericRange<double> XRange
        {
            get; protected set;
        }
        public NumericRange<double> YRange
        {
            get; protected set;
        }
        public bool IsGeographic
        {
            get
            {
                return _osrSrs.IsGeographic() != 0;
            }
        }
        public bool IsProjected
        {
            get
            {
                return _osrSrs.IsProjected() != 0;
            }
        }
        public string ProjectionLinearUnits
        {
            get { return _osrSrs.GetLinearUnitsName(); }
        }

        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();
            // GetType().Name reports the runtime type, so a subclass prints its own name, for
            // example "GdalSpatialReference: WGS 84".
            sb.AppendFormat("{0}: {1}", this.GetType().Name, Name);
            return sb.ToString();
        }
        
        private void DecodeEpsg()
        {
            // -1 marks "no usable EPSG code" and survives every failure branch below. For example,
            // authority "epsg" with code "4326" sets 4326, while code "0" or "abc" logs a warning
            // and keeps -1.
            EpsgCode = -1;
            // Passing null asks for the authority of the root node of the reference.
            string s = _osrSrs.GetAuthorityName(null);
            if (s != null)
            {
                // Case-insensitive, so "epsg" and "EPSG" both match.
                if (string.Equals(s, "EPSG",  StringComparison.OrdinalIgnoreCase))
                {
                    var code = _osrSrs.GetAuthorityCode(null);
                    if (code != null)
                    {
                        int i;
                        if (int.TryParse(code, out i))
                        {
                            // Zero and negative codes are rejected as EPSG identifiers.
                            if (i > 0)
                            {
                                EpsgCode = i;
                            }
                            else
                            {
                                LogManager.GetCurrentClassLogger().Warn("GDAL authority code |{2}| for spatial reference {0} and authority {1} is an unexpected integer (illegal EPSG): {3}", Name, s, code, i);
                            }
                        }
                        else
                        {
                            LogManager.GetCurrentClassLogger().Warn("GDAL authority code |{2}| for spatial reference {0} and authority {1} is not an integer EPSG", Name, s, code);
                        }
                    }
                    else
                    {
                        LogManager.GetCurrentClassLogger().Warn("GDAL unable to get authority code for spatial reference {0} and authority {1}", Name, s);
                    }
                }
                else
                {
                    LogManager.GetCurrentClassLogger().Warn("GDAL authority for spatial reference {0} is NOT EPSG: {1}", Name, s);
                }
            }
            else
            {
                LogManager.GetCurrentClassLogger().Warn("GDAL unable to get authority for spatial reference {0}", Name);
            }
        }

        #region Implement IDisposable
        /// <summary>
        /// This property is set to true on the first and only successful call to Dispose.
        /// </summary>
        bool IsDisposed { get; set; }

        /// <summary>
        /// Standard Dispose pattern.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            // For language safety, inform GC that Dispose has been called for this object and the finalizer was suppressed.
            // This avoids the finalizer being called unnecessarily.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Helper function for implementing IDisposable. The isDisposing parameter is true on a Dispose, false on a destructor (finalize) call.
        /// </summary>
        protected virtual void Dispose(bool isDisposing)
        {
            try
            {
                if (!IsDisposed)
                {
                    if (isDisposing)
                    {
                        DisposeManagedResources();
                    }

                    // There are no unmanaged resources to release, but if we add them, they need to are released here.
                    DisposeUnmanagedResources();
                }
            }
            finally
            {
                // Set in finally, so a failure while disposing the OSR object still marks this
                // instance disposed and repeat calls do nothing.
                IsDisposed = true;
            }
        }
        #endregion

        private void DisposeManagedResources()
        {
            // The SpatialReference passed to the constructor is disposed here, so it must not be
            // used after this instance is disposed.
            if (_osrSrs != null) _osrSrs.Dispose();
        }
        private void DisposeUnmanagedResources()
        {
            
        }
    }
}
