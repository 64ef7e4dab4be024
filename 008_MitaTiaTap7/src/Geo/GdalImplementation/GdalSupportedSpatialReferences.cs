/*
 * Builds lists of spatial reference descriptors by reading the GDAL coordinate system CSV files,
 * gcs.csv for geographic and pcs.csv for projected. Each public method finds its file in the GDAL
 * data folder and passes its category, coordinate ranges and geographic flag to a shared reader.
 * The reader maps the needed columns from the header row and turns each data row into a
 * descriptor. It asks the factory for the row's EPSG code, which makes the factory create and
 * cache that GDAL spatial reference as a side effect, and it skips codes in a fixed exclusion
 * list.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using MitaTia.Tap7.Properties;
using NLog;
using MitaTia.Tap7.Common;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Geo.GdalImplementation
{
    /// <summary>
    /// Lists the spatial references found in the GDAL data files,
    /// filtering out EPSG codes which are not supported.
    /// </summary>
    internal class GdalSupportedSpatialReferences
    {
        public static List<ISpatialReferenceDescriptor> GetGeographicList(ISpatialReferenceFactory factory)
        {
            factory.ThrowIfNull();

            var csvPath = GetCsvFullPath("gcs.csv");
            // A missing data folder or file gives null rather than an empty list; the cause is
            // logged as fatal by GetCsvFullPath.
            if (csvPath == null) return null;

            var cat = Resources.SrsCat_Geographic;

            var xr = Ranges.Longitude_deg;
            var yr = Ranges.Latitude_deg;

            return ReadCsvSpatialReferenceDescriptors(factory, csvPath, "COORD_REF_SYS_NAME", "COORD_REF_SYS_CODE", cat, true, xr, yr);
        }

        public static List<ISpatialReferenceDescriptor>  GetProjectedList(ISpatialReferenceFactory factory)
        {
            factory.ThrowIfNull();

            var csvPath = GetCsvFullPath("pcs.csv");
            if (csvPath == null) return null;

            var cat = Resources.SrsCat_Projected;

            var xr = Ranges.XProjected_m;
            var yr = Ranges.YProjected_m;

            return ReadCsvSpatialReferenceDescriptors(factory, csvPath, "COORD_REF_SYS_NAME", "COORD_REF_SYS_CODE", cat, false, xr, yr);
        }

        /// <summary>
        /// Rows are read in file order, so the result keeps the CSV order. Blank lines are ignored
        /// and the first non-blank line is treated as the header.
        /// </summary>
        private static List<ISpatialReferenceDescriptor> ReadCsvSpatialReferenceDescriptors(ISpatialReferenceFactory factory, string csvPath, string nameCol, string epsgCol, string category, bool isGeographic, NumericRange<double> xrange, NumericRange<double> yrange)
        {
            var quotationChars = new[] {'"'};

            var result = new List<ISpatialReferenceDescriptor>();

            using (Stream stream = new FileStream(csvPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                using (StreamReader reader = new StreamReader(stream))
                {
                    var firstLine = true;
                    Dictionary<string, int> colDictionary = null;
                    // Holds the split limit once the header is known; it stays at 1 only until
                    // then.
                    var minWordCount = 1;

                    const char comma = ',';
                    char[] splitChars = new [] { comma };

                    string line;
                    while ((line = reader.ReadLine()) != null)
                    {
                        line = line.Trim();

                        if (line.Length == 0)
                        {
                            // skip blank lines
                        }
                        else if (firstLine)
                        {
                            // Header row - get column numbers for columns we need

                            colDictionary = GetCsvSchema(new[] {epsgCol, nameCol}, line, csvPath);
                            // A header without both columns ends the loop, so the method returns
                            // an empty list, not null.
                            if (colDictionary == null)
                            {
                                break;
                            }
                            // With the EPSG column at index 0 and the name at index 1, the limit
                            // is 3: words[0] and words[1] are the needed fields and words[2] holds
                            // the rest of the line unsplit.
                            minWordCount = 2 + colDictionary.Values.Max();
                            firstLine = false;
                        }
                        else
                        {
                            // Split with a count stops after the needed columns, so commas in
                            // later fields do not add elements.
                            var words = line.Split(splitChars, minWordCount);

                            // need to grab it this way because lines have invalid mismatched quotes
                            int epsgCode;
                            // On a parse failure TryParse leaves epsgCode at 0, and the row still
                            // goes on to the checks below.
                            if (!int.TryParse(words[colDictionary[epsgCol]], out epsgCode))
                            {
                                LogManager.GetCurrentClassLogger().Fatal("Failed to parse EPSG '{0}' from {1}", words[colDictionary[epsgCol]], csvPath);
                            }

                            // Contains here is a linear LINQ search over an array that
                            // UnsupportedEpsg builds again on each access.
                            if (UnsupportedEpsg.Contains(epsgCode))
                            {
                                // skip bogus entries
                                continue;
                            }

                            // Only leading and trailing double quotes are removed from the name.
                            var name = words[colDictionary[nameCol]].Trim(quotationChars);

                            var otherInfo = string.Empty;

                            SpatialReferenceDescriptor descriptor;
                            try
                            {
                                // Besides reading the units name, this makes the factory build the
                                // GDAL spatial reference and keep it in its EPSG cache. A result
                                // that is not an IGdalSpatialReference leaves otherInfo empty.
                                var gsr = factory.LookupByEpsg(epsgCode) as IGdalSpatialReference;
                                if (gsr != null)
                                {
                                    otherInfo = gsr.OsrSrs.GetLinearUnitsName();
                                }
                            }
                            catch (ApplicationException)
                            {
                                // Failed to create OSGeo.OGR.SpatialReference for EPSG code, skip it.
                                LogManager.GetCurrentClassLogger().Info("Cannot create from EPSG {0} - {1} (from {2})", epsgCode, name, Path.GetFileName(csvPath));
                                continue;
                            }

                            // isGeographic and its negation are passed as two separate flags, so
                            // each descriptor is marked either geographic or projected, never
                            // both.
                            descriptor = new SpatialReferenceDescriptor(name, category, string.Empty, epsgCode, factory, xrange, yrange, isGeographic, !isGeographic, otherInfo);

                            result.Add(descriptor);
                        }
                    }
                }
            }

            return result;
        }

        #region CSV Helper Methods

        private static string GetCsvFullPath(string csvFilename)
        {
            // The folder comes from Gdal.DataDir; both this folder and the file must exist before
            // the path is returned.
            string dataDir = Gdal.DataDir;
            if (!Directory.Exists(dataDir))
            {
                LogManager.GetCurrentClassLogger().Fatal("Unable to find GDAL data folder: {0}", dataDir);
                return null;
            }

            var csvPath = Path.Combine(dataDir, csvFilename);
            if (!File.Exists(csvPath))
            {
                LogManager.GetCurrentClassLogger().Fatal("Unable to find GDAL data file: {0}", csvPath );
                return null;
            }

            return csvPath;
        }


        private static Dictionary<string, int> GetCsvSchema(IEnumerable<string> columnNames, string firstLine, string csvPath)
        {
            var colDictionary = new Dictionary<string, int>();

            // Quotes and commas both act as separators and empty entries are dropped, so header
            // indices count only non-empty names. They match data-row indices only while the
            // header fields before the needed columns are plain, non-empty names.
            var words = firstLine.Split(new[] {',', '"'}, StringSplitOptions.RemoveEmptyEntries);

            foreach (var columnName in columnNames)
            {
                var found = false;
                for (int i = 0; i < words.Length; i++)
                {
                    // Matching ignores case, and the first matching header word wins.
                    if (columnName.Equals(words[i], StringComparison.OrdinalIgnoreCase))
                    {
                        colDictionary[columnName] = i;
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    LogManager.GetCurrentClassLogger().Fatal("Unable to locate GDAL CSV file column '{0}' in {1}", columnName, csvPath);
                    // One missing column is enough to reject the whole schema.
                    return null;
                }
            }

            return colDictionary;
        }

        #endregion

        private static IEnumerable<int> UnsupportedEpsg
        {
            get
            {
                // EPSG codes in this array never become descriptors.
                int[] settings = {
                    2218,
                    2221,
                    2296,
                    2297,
                    2298,
                    2299,
                    2300,
                    2301,
                    2302,
                    2303,
                    2304,
                    2305,
                    2306,
                    2307,
                    2963,
                    2985,
                    2986,
                    3052,
                    3053,
                    3139,
                    3144,
                    3145,
                    3173,
                    3295,
                    3993,
                    5017,
                    5224,
                    5225,
                    5515,
                    5516,
                    5819,
                    5820,
                    5821,
                    32600,
                    32663,
                    32700
                };
                return settings;
            }
        }
    }
}
