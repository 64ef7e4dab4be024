using System;
using System.Collections.Generic;
using System.Reflection;
using NLog;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;
using System.IO;
using DotNetDBF;
using System.Globalization;
using System.Threading;
using MitaTia.Tap7.Common.Utility;

namespace MitaTia.Tap7.Tap6Compatibility
{
    /// <summary>
    /// Static helper that reads the TAP6 elevation index dBase table and turns it into a list of
    /// existing, supported elevation files for an area.
    /// </summary>
    public sealed class Tap6ElevationIndex
    {
        #region Public Methods

        /// <summary>
        /// Get a list of filenames of elevation model files from the index that intersect the given extent.
        /// </summary>
        /// <param name="extent">The extent.</param>
        /// <param name="elevSourceFactory">The factory used to check if files are valid elevation data sources.</param>
        /// <returns></returns>
        public static IList<string> GetElevationFileList(IGeoBoundingBox extent, IElevationSourceFactory elevSourceFactory)
        {
            extent.ThrowIfNull();
            elevSourceFactory.ThrowIfNull();

            // get the file list
            string dbfFilename = Tap6Environment.GetElevationMapIndexFilename();
            // No install folder or no index file yields null, not an empty list, so callers must
            // check for null.
            if (string.IsNullOrWhiteSpace(dbfFilename)) return null;

            List<string> fileList;
            try
            {
                // First try with the thread's current culture; a DBFException here is taken to
                // mean decimal numbers failed to parse under that culture.
                fileList = Tap6ElevationIndex.GetElevationFileList(dbfFilename, extent, elevSourceFactory);
            }
            catch (DBFException) // assume it's a number format exception
            {
                // use invariant culture
                CultureInfo curCulture = Thread.CurrentThread.CurrentCulture;
                try
                {
                    // Retry with "." as the decimal separator, since the index file's numbers may
                    // not match the user's locale.
                    CultureInfo culture = new CultureInfo("en-US");
                    culture = (CultureInfo)culture.Clone();
                    // at the time of writing, the dbf library doesn't use the number grouping separator, so we don't have to do it
                    culture.NumberFormat.NumberDecimalSeparator = ".";
                    Thread.CurrentThread.CurrentCulture = culture;
                    fileList = Tap6ElevationIndex.GetElevationFileList(dbfFilename, extent, elevSourceFactory);
                }
                finally
                {
                    // Always restore the caller's culture, even if the retry throws; otherwise
                    // every later formatting on this thread would be affected.
                    Thread.CurrentThread.CurrentCulture = curCulture;
                }
            }
            return fileList;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Returns a list of all the matching file names in the given database and extent.
        /// </summary>
        /// <param name="dbfFilename">The database filename.</param>
        /// <param name="extent">The extent.</param>
        /// <param name="elevSourceFactory">The factory used to check if files are valid elevation data sources.</param>
        /// <returns></returns>
        private static List<string> GetElevationFileList(string dbfFilename, IGeoBoundingBox extent, IElevationSourceFactory elevSourceFactory)
        {
            List<string> fileList = new List<string>();
            // FileShare.ReadWrite lets the table be read while another process, such as TAP6
            // itself, has it open.
            using (FileStream datStream = File.Open(dbfFilename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            using (DBFReader reader = new DBFReader(datStream))
            {
                object[] dbRec;
                while((dbRec = (object[])reader.NextRecord()) != null)
                {
                    ElevationIndexRecord rec = new ElevationIndexRecord(reader.Fields, dbRec);

                    // Records outside the extent are skipped before any file system check, keeping
                    // disk access to the relevant tiles.
                    if(!IndexIntersectsExtent(rec, extent))
                        continue;

                    // check the filename for the following conditions:
                    // - file does not exist
                    // - file is not a supported type
                    // cases above mean we continue on to the next iteration, i.e., exclude the filename
                    string filename = Path.Combine(rec.SOURCEPATH, rec.SOURCEFILE);
                    // Missing files are logged as errors and left out rather than failing the
                    // whole list.
                    if (!File.Exists(filename))
                    {
                        LogManager.GetCurrentClassLogger().Error("Elevation file not found: {0}", filename);
                        continue;
                    }
                    // Unsupported types are only logged at Info level, since the index may list
                    // formats this program does not read.
                    if (!elevSourceFactory.IsSupportedFileExtension(filename))
                    {
                        LogManager.GetCurrentClassLogger().Info("Elevation file type not supported: {0}", filename);
                        continue;
                    }
                    fileList.Add(filename);
                }
            }
            return fileList;
        }

        /// <summary>
        /// Returns <c>true</c> if the elevation index <paramref name="rec"/> is within the given <paramref name="extent"/>.
        /// </summary>
        /// <param name="rec">The index record.</param>
        /// <param name="extent">The extent.</param>
        /// <returns></returns>
        private static bool IndexIntersectsExtent(IElevationIndex rec, IGeoBoundingBox extent)
        {
            // The record's box is built from its north-west and south-east corners; Add grows the
            // box to enclose each point.
            GeoBoundingBox recExtent = new GeoBoundingBox();
            recExtent.Add(new Wgs84Point(rec.WLON, rec.NLAT));
            recExtent.Add(new Wgs84Point(rec.ELON, rec.SLAT));
            return extent.Intersects(recExtent);
        }

        #endregion

        #region Private class

        /// <summary>
        /// Fills its properties by reflection: a field is copied only when its upper-cased dBase
        /// name equals a property name, so renaming a property silently stops it being loaded.
        /// </summary>
        private class ElevationIndexRecord : IElevationIndex
        {
            public ElevationIndexRecord(DBFField[] fields, object[] rec)
            {
                // Numbers are parsed with the thread culture, which the caller may have switched
                // to use "." for the retry.
                CultureInfo locale = CultureInfo.CurrentCulture;
                for (int i = 0; i < fields.Length; ++i)
                {
                    string fieldName = fields[i].Name.ToUpper();
                    switch(fieldName)
                    {
                        // string properties
                        case "RMDESCID":
                        case "DATUM":
                        case "SCRIPTNAME":
                        case "PRIORITY":
                        case "SCRIPTFILE":
                        case "SOURCEFILE":
                        case "SOURCEPATH":
                            {
                                // A field missing from the table leaves its property at null or 0.
                                string val = (string)rec[i];
                                PropertyInfo prop = this.GetType().GetProperty(fieldName);
                                prop.SetValue(this, val, BindingFlags.NonPublic | BindingFlags.Instance, null, null, null);
                                break;
                            }
                        // double properties
                        case "YRES":
                        case "XRES":
                        case "WLON":
                        case "ELON":
                        case "SLAT":
                        case "NLAT":
                        case "REMMEDIA":
                        case "USESET":
                            {
                                double val = DotNetDbfHelper.DoubleFromField(rec[i], locale);
                                PropertyInfo prop = this.GetType().GetProperty(fieldName);
                                prop.SetValue(this, val, BindingFlags.NonPublic | BindingFlags.Instance, null, null, null);
                                break;
                            }
                        default:
                            break;
                    }
                }
            }
            #region IElevationIndex implementation

            public string RMDESCID { get; private set; }
            public string DATUM { get; private set; }
            public double YRES { get; private set; }
            public double XRES { get; private set; }
            public string SCRIPTNAME { get; private set; }
            public double WLON { get; private set; }
            public double ELON { get; private set; }
            public double SLAT { get; private set; }
            public double NLAT { get; private set; }
            public double REMMEDIA { get; private set; }
            public double USESET { get; private set; }
            public string PRIORITY { get; private set; }
            public string SCRIPTFILE { get; private set; }
            public string SOURCEFILE { get; private set; }
            public string SOURCEPATH { get; private set; }

            #endregion
        }

        /// <summary>
        /// Represents a TAP6 Elevation Data file index record.
        /// </summary>
        public interface IElevationIndex
        {
            string RMDESCID { get; }
            string DATUM { get; }
            double YRES { get; }
            double XRES { get; }
            string SCRIPTNAME { get; }
            double WLON { get; }
            double ELON { get; }
            double SLAT { get; }
            double NLAT { get; }
            double REMMEDIA { get; }
            double USESET { get; }
            string PRIORITY { get; }
            string SCRIPTFILE { get; }
            string SOURCEFILE { get; }
            string SOURCEPATH { get; }
        }


        #endregion
    }

}
