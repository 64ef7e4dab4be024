using System;
using System.Collections.Generic;
using System.Linq;
using OSGeo.OGR;
using OSGeo.OSR;
using MitaTia.Tap7.Common;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Properties;
using NLog;

namespace MitaTia.Tap7.Geo.GdalImplementation
{
    /// <summary>
    /// Creates and looks up the available GDAL spatial references.
    /// </summary>
    internal class GdalSpatialReferenceFactory : ISpatialReferenceFactory
    {
        private Dictionary<string, GdalSpatialReference> _commonNameDict;
        private Dictionary<int, GdalSpatialReference> _epsgDict;
        private List<ISpatialReferenceDescriptor> _geographicSrsList;
        private List<ISpatialReferenceDescriptor> _projectedSrsList;
        private Dictionary<int, ISpatialReferenceDescriptor> _descriptorByEpsg;

        #region Public Methods

        /// <summary>
        /// Initializes all GDAL spatial references
        /// </summary>
        /// <returns>False if some setup items were not able to be created.</returns>
        public bool Initialize()
        {
            // Common names are matched ignoring case, so "wgs84" and "WGS84" find the same
            // reference.
            _commonNameDict = new Dictionary<string, GdalSpatialReference>(StringComparer.OrdinalIgnoreCase);
            _epsgDict = new Dictionary<int, GdalSpatialReference>();
            // Sized up front because the geographic and projected tables together fill it with
            // thousands of descriptors.
            _descriptorByEpsg = new Dictionary<int, ISpatialReferenceDescriptor>(4096);

            // Essential common named datums
            var success = CreateCommonDatums();

            // Create WGS84 as it is frequently used
            Wgs84SpatialReference = Lookup("WGS84");

            // A failed datum only turns the result false; the factory stays usable, and
            // Wgs84SpatialReference is null if WGS84 itself failed.
            return success;
        }

        /// <summary>
        /// Gets the available geographic SRS.
        /// </summary>
        /// <returns></returns>
        public ICollection<ISpatialReferenceDescriptor>  GetGeographicList()
        {
            if (_geographicSrsList == null)
            {
                // Built once and cached; a null result from a missing GDAL data file is not
                // cached, so the next call tries again.
                _geographicSrsList =  GdalSupportedSpatialReferences.GetGeographicList(this);

                // Add throws on a duplicate EPSG code, so a code listed twice in the table, or in
                // both tables, stops the fill partway through.
                _geographicSrsList.ForEach(srs => _descriptorByEpsg.Add(srs.EpsgCode, srs));
            }
            return _geographicSrsList;
        }

        /// <summary>
        /// Gets the available projected SRS.
        /// </summary>
        /// <returns></returns>
        public ICollection<ISpatialReferenceDescriptor> GetProjectedList()
        {
            if (_projectedSrsList == null)
            {
                _projectedSrsList = GdalSupportedSpatialReferences.GetProjectedList(this);

                _projectedSrsList.ForEach(srs => _descriptorByEpsg.Add(srs.EpsgCode, srs));
            }
            return _projectedSrsList;
        }

        /// <summary>
        /// Look up SR by EPSG code, but get only descriptor without creating actual GDAL SR.
        /// Lists of available descriptors are initialized if required.
        /// </summary>
        /// <param name="epsg">Valid EPSG code.</param>
        /// <returns>Descriptor object or NULL if requested EPSG code is not present in the lists.</returns>
        public ISpatialReferenceDescriptor GetDescriptorByEpsg(int epsg)
        {
            Validate.Require<ArgumentOutOfRangeException>(epsg > 0, "EPSG <= 0");

            // Both lists are filled first so the descriptor map is complete before it is searched.
            GetGeographicList();
            GetProjectedList();

            ISpatialReferenceDescriptor descriptor;
            // On a miss TryGetValue leaves descriptor null, which is returned as "not found".
            _descriptorByEpsg.TryGetValue(epsg, out descriptor);
            return descriptor;
        }

        /// <summary>
        /// Looks up by common name.
        /// </summary>
        /// <param name="name">Common name of the spatial reference.</param>
        /// <returns>The spatial reference or NULL if the name is not found.</returns>
        public ISpatialReference Lookup(string name)
        {
            // A missing name is logged but not thrown; callers get null.
            name.ThrowIfNull();

            GdalSpatialReference sr;
            if (!_commonNameDict.TryGetValue(name, out sr))
            {
                LogManager.GetCurrentClassLogger().Warn("Failed GdalSpatialReferenceFactory.Lookup for '{0}'", name);
            }

            return sr;
        }

        /// <summary>
        /// Look up SR by EPSG code.
        /// Creates the appropriate GDAL spatial reference if required.
        /// </summary>
        /// <param name="epsg">Valid EPSG code.</param>
        /// <returns>The spatial reference or NULL if the format is not found.</returns>
        public ISpatialReference LookupByEpsg(int epsg)
        {
            // Zero and negative codes are rejected here, before GDAL is asked.
            if (epsg <= 0) throw new ArgumentOutOfRangeException("Invalid EPSG code " + epsg);

            GdalSpatialReference sr;
            if (_epsgDict.TryGetValue(epsg, out sr))
            {
                return sr;
            }

            // Only references that GDAL could build are cached by CrossListByEpsg, so a failed
            // code is retried with GDAL on each lookup.
            sr = CreateByEpsg(epsg, "EPSG " + epsg, null);

            return sr;
        }

        /// <summary>
        /// Looks up the EPSG code and creates a GDAL spatial reference if not found.
        /// Use this overload if you need advanced descriptor information
        /// that isn't covered by the EPSG maps.
        /// </summary>
        /// <param name="descriptor">Spatial reference descriptor.</param>
        /// <returns>The spatial reference or NULL if the format is not found.</returns>
        public ISpatialReference Create(ISpatialReferenceDescriptor descriptor)
        {
            descriptor.ThrowIfNull();

            GdalSpatialReference sr;
            if (_epsgDict.TryGetValue(descriptor.EpsgCode, out sr))
            {
                return sr;
            }
            // A cached reference is returned as it is, so this descriptor's name and category do
            // not apply to a code that is already cached.
            sr = CreateByEpsg(descriptor.EpsgCode, descriptor.Name, descriptor.Category);

            return sr;
        }

       public ISpatialReference Wgs84SpatialReference
       {
           get; 
           protected set; 
       }

        public ICoordinate CreateCoordinate(double x, double y, int epsg)
        {
            ISpatialReference sr;
            try
            {
                // A null result for an unknown code is checked below, before the range check.
                sr = LookupByEpsg(epsg);
            }
            catch (ArgumentOutOfRangeException)
            {
                LogManager.GetCurrentClassLogger().Warn("Invalid EPSG code {0}", epsg);
                return null;
            }

            if (sr == null)
            {
                LogManager.GetCurrentClassLogger().Warn("Unknown EPSG code {0}", epsg);
                return null;
            }

            // Geographic references use degree ranges and projected ones use metre ranges, as set
            // in CreateFromSpatialReference.
            if (!sr.XRange.InRange(x))
            {
                LogManager.GetCurrentClassLogger().Warn("x coordinate {0} not in range {1}-{2} for SRS {3}", new object[] {x, sr.XRange.Min, sr.XRange.Max, sr.Name});
                return null;
            }
            if (!sr.YRange.InRange(y))
            {
                LogManager.GetCurrentClassLogger().Warn("y coordinate {0} not in range {1}-{2} for SRS {3}", new object[] {y, sr.YRange.Min, sr.YRange.Max, sr.Name});
                return null;
            }

            var c = sr.CreateCoordinate(x, y);

            return c;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Creates a basic datum.
        /// </summary>
        /// <returns>False if some items were not able to be created.</returns>
        private bool CreateCommonDatums()
        {
            bool success = true;

            // The first entry of each group is passed to GDAL as user input; the others are only
            // aliases in the name map.
            var datumSynonymGroups = new[] {
	                                         new[] {"NAD27", "NAD-27", "NAD 27"},
	                                         new[] {"NAD83", "NAD-83", "NAD 83"},
	                                         new[] {"WGS72", "WGS-72", "WGS 72"},
	                                         new[] {"WGS84", "WGS-84", "WGS 84"}
	                                     };

            foreach (var synonyms in datumSynonymGroups)
            {
                var sr = CreateDatum(synonyms);
                if (sr == null)
                {
                    success = false;
                }
            }

            return success;
        }

        /// <summary>
        /// Creates a datum and registers it under all of its synonyms.
        /// </summary>
        /// <param name="synonyms">What to call the datum.</param>
        /// <returns>The new spatial reference.</returns>
        private GdalSpatialReference CreateDatum(string[] synonyms)
        {
            var gsr = CreateByUserInput(synonyms[0]);

            if (gsr != null)
            {
                // Registering by EPSG as well lets LookupByEpsg return the same object as Lookup
                // by name.
                CrossListByEpsg(gsr);

                // Add aliases
                foreach (var synonym in synonyms)
                {
                    _commonNameDict[synonym] = gsr;
                }
            }

            return gsr;
        }

        /// <summary>
        /// Creates a gdal spatial reference from the ogr user input format.
        /// What is documented as 'OGR user input' is here:
        /// http://gdal.org/ogr/classOGRSpatialReference.html
        /// </summary>
        /// <param name="userInputName">Input as stipulated by OGR.</param>
        /// <returns></returns>
        private GdalSpatialReference CreateByUserInput(string userInputName)
        {
            GdalSpatialReference gdalSr = null;

            string wkt;
            // The name is resolved to WKT first because user input accepts more forms than a plain
            // EPSG import.
            int status = Osr.GetUserInputAsWKT(userInputName, out wkt);
            if (status == Ogr.OGRERR_NONE)
            {
                var sr = new SpatialReference(wkt);
                gdalSr = CreateFromSpatialReference(sr, userInputName, null);
            }
            else
            {
                LogManager.GetCurrentClassLogger().Error("Failed to create OSGeo.OSR.SpatialReference for {0}", userInputName);
            }

            return gdalSr;
        }

        private void CrossListByEpsg(GdalSpatialReference gsr)
        {
            // The first reference registered for a code wins, so a datum created at start-up is
            // not replaced by a later EPSG import.
            if (gsr.EpsgCode > 0 && !_epsgDict.ContainsKey(gsr.EpsgCode))
                _epsgDict[gsr.EpsgCode] = gsr;
        }

        /// <summary>
        /// Creates a OGR spatial reference and returns the associated
        /// GDAL spatial reference.
        /// </summary>
        private GdalSpatialReference CreateByEpsg(int epsg, string name, string category)
        {
            var sr = new SpatialReference(null);
            var status = sr.ImportFromEPSG(epsg);
            if (status != Ogr.OGRERR_NONE)
            {
                LogManager.GetCurrentClassLogger().Error("Failed to create OSGeo.OSR.SpatialReference for EPSG code {0}", epsg);
                return null;
            }

            var gsr = CreateFromSpatialReference(sr, name, category);
            CrossListByEpsg(gsr);
            return gsr;
        }

        /// <summary>
        /// Creates a GDAL spatial reference from an existing OGR spatial reference.
        /// </summary>
        private GdalSpatialReference CreateFromSpatialReference(SpatialReference sr, string name, string category)
        {
            NumericRange<double> xRange, yRange;
            string guessCategory;
            // IsProjected returns 0 for anything not projected, so such references get the
            // longitude and latitude limits in degrees.
            if (sr.IsProjected() == 0)
            {
                xRange = Ranges.Longitude_deg;
                yRange = Ranges.Latitude_deg;
                guessCategory = Resources.SrsCat_Geographic;
            }
            else
            {
                xRange = Ranges.XProjected_m;
                yRange = Ranges.YProjected_m;
                guessCategory = Resources.SrsCat_Projected;
            }

            // A category supplied by the caller overrides the one guessed from the projection
            // type.
            if (!string.IsNullOrEmpty(category))
                guessCategory = category;

            var gsr = new GdalSpatialReference(sr, guessCategory, name, this, xRange, yRange);
            return gsr;
        }
        #endregion
    }
}
