using System.Collections.Generic;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Study;
using System.Reflection;
using System.IO;
using DotNetDBF;
using System.Globalization;
using System.Threading;
using System;

namespace MitaTia.Tap7.Tap6Compatibility
{
    /// <summary>
    /// Represents a table of calculated losses from clutter for a given location in the United States.
    /// </summary>
    public class Tap6LulcLossTable : ILulcLossTable
    {
        /// <summary>
        /// When no template file is found, the three tables are built empty, so every lookup gives
        /// 0 dB, as for a code the template does not list.
        /// </summary>
        private readonly LulcLossTable _lulcLossTable;
        private readonly LulcLossTable _okArea;
        private readonly LulcLossTable _okStreet;

        public Tap6LulcLossTable(Tap6SwDefaultsIni swDefaults, string templateName, double freq_MHz)
        {
            swDefaults.ThrowIfNull();
            templateName.ThrowIfNull();

            // ReadLossTable leaves the dictionaries empty when there is no template file.
            Dictionary<byte, double> lulcDict = new Dictionary<byte, double>();
            Dictionary<byte, double> areaDict = new Dictionary<byte, double>();
            Dictionary<byte, double> streetDict = new Dictionary<byte, double>();
            // The three dictionaries are filled in one pass over the file and share the same keys.
            this.ReadLossTable(lulcDict, areaDict, streetDict, templateName, freq_MHz);
            this._lulcLossTable = new LulcLossTable(lulcDict);
            this._okArea = new LulcLossTable(areaDict);
            this._okStreet = new LulcLossTable(streetDict);
        }

        /// <summary>
        /// Lookups the loss value table using the code provided.
        /// </summary>
        /// <param name="andersonLulcCode">The anderson lulc code.</param>
        /// <returns></returns>
        public double LookupLoss_dB(byte andersonLulcCode)
        {
            return this._lulcLossTable.LookupLoss_dB(andersonLulcCode);
        }

        /// <summary>
        /// Lookups the ok area loss_db.
        /// </summary>
        /// <param name="andersonLulcCode">The anderson lulc code.</param>
        /// <returns></returns>
        public double LookupOkAreaLoss_db(byte andersonLulcCode)
        {
            return this._okArea.LookupLoss_dB(andersonLulcCode);
        }

        /// <summary>
        /// Lookups the ok street loss_db.
        /// </summary>
        /// <param name="andersonLulcCode">The anderson lulc code.</param>
        /// <returns></returns>
        public double LookupOkStreetLoss_db(byte andersonLulcCode)
        {
            return this._okStreet.LookupLoss_dB(andersonLulcCode);
        }


        #region Private Methods

        /// <param name="lulcDict">The loss value table.</param>
        /// <param name="areaDict">The area table.</param>
        /// <param name="streetDict">The street.</param>
        /// <param name="templateName">Name of the template.</param>
        /// <param name="freq_MHz">The frequency_MHz.</param>
        private void ReadLossTable(Dictionary<byte, double> lulcDict, Dictionary<byte, double> areaDict, Dictionary<byte, double> streetDict, string templateName, double freq_MHz)
        {
            // get the file list
            string dbfFilename = Tap6Environment.GetLulcLossTemplateFilename();
            if (string.IsNullOrWhiteSpace(dbfFilename))
                return;

            try
            {
                // A DBFException is taken as a number format failure and the read is retried with
                // "." as the decimal separator.
                this.ReadLossTable(dbfFilename, lulcDict, areaDict, streetDict, templateName, freq_MHz);
            }
            catch (DBFException) // assume it's a number format exception
            {
                // use invariant culture
                CultureInfo curCulture = Thread.CurrentThread.CurrentCulture;
                try
                {
                    CultureInfo culture = new CultureInfo("en-US");
                    culture = (CultureInfo)culture.Clone();
                    // at the time of writing, the dbf library doesn't use the number grouping separator, so we don't have to do it
                    culture.NumberFormat.NumberDecimalSeparator = ".";
                    Thread.CurrentThread.CurrentCulture = culture;
                    // Entries added before the first attempt failed remain; the retry overwrites
                    // them with the same keys.
                    this.ReadLossTable(dbfFilename, lulcDict, areaDict, streetDict, templateName, freq_MHz);
                }
                finally
                {
                    // The caller's culture is restored even if the retry throws.
                    Thread.CurrentThread.CurrentCulture = curCulture;
                }
            }
        }

        /// <summary>
        /// Reads the file and filters it by Template name and Frequency (both low and high values)
        /// </summary>
        /// <param name="dbfFilename">The DBF filename.</param>
        /// <param name="lulcDict">The loss value table.</param>
        /// <param name="areaDict">The area dict.</param>
        /// <param name="streetDict">The street dict.</param>
        /// <param name="templateName">Name of the template.</param>
        /// <param name="freq_MHz">The frequency_MHz.</param>
        private void ReadLossTable(string dbfFilename, Dictionary<byte, double> lulcDict, Dictionary<byte, double> areaDict, Dictionary<byte, double> streetDict, string templateName, double freq_MHz)
        {
            using (FileStream datStream = File.Open(dbfFilename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            using (DBFReader reader = new DBFReader(datStream))
            {
                object[] dbRec;
                while((dbRec = (object[])reader.NextRecord()) != null)
                {
                    LulcLossTemplateRecord rec = new LulcLossTemplateRecord(reader.Fields, dbRec);
                    // Template names match case-insensitively; a record without a TEMPLATE field
                    // has a null value and never matches.
                    if(!templateName.Equals(rec.TEMPLATE, System.StringComparison.OrdinalIgnoreCase))
                        continue;
                    // Both band edges are inclusive, so a frequency on a shared edge matches both
                    // rows and the later row wins.
                    if (!(rec.FREQLOW <= freq_MHz && freq_MHz <= rec.FREQHIGH))
                        continue;
                    // The code is truncated to a byte; values above 255 wrap, for example 257
                    // becomes 1 in the default unchecked context.
                    byte code = (byte) rec.LULCCODE;
                    // Duplicate codes overwrite, so the last matching record in file order wins.
                    lulcDict[code] = rec.DBLOSS;
                    areaDict[code] = rec.OKAREA;
                    streetDict[code] = rec.OKSTREET;
                }
            }
        }

        // Class to hold the swlulcdb.dbf records in memory.
        private class LulcLossTemplateRecord : ILulcLossTemplateRecord
        {
            /// <summary>
            /// Only fields whose upper-cased names equal property names are loaded; absent fields
            /// stay null or 0.
            /// </summary>
            public LulcLossTemplateRecord(DBFField[] fields, object[] rec)
            {
                CultureInfo locale = CultureInfo.CurrentCulture;
                for (int i = 0; i < fields.Length; ++i)
                {
                    string fieldName = fields[i].Name.ToUpper();
                    switch(fieldName)
                    {
                        // string properties
                        case "TEMPLATE":
                        case "RANGEDESCR":
                            {
                                string val = (string)rec[i];
                                PropertyInfo prop = this.GetType().GetProperty(fieldName);
                                prop.SetValue(this, val, BindingFlags.NonPublic | BindingFlags.Instance, null, null, null);
                                break;
                            }
                        // double properties
                        case "FREQLOW":
                        case "FREQHIGH":
                        case "LULCCODE":
                        case "DBLOSS":
                        case "OKAREA":
                        case "OKSTREET":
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

            #region ILulcLossTemplateRecord implementation

            public string TEMPLATE { get; private set; }
            public double FREQLOW { get; private set; }
            public double FREQHIGH { get; private set; }
            public string RANGEDESCR { get; private set; }
            public double LULCCODE { get; private set; }
            public double DBLOSS { get; private set; }
            public double OKAREA { get; private set; }
            public double OKSTREET { get; private set; }
            #endregion
        }

        private interface ILulcLossTemplateRecord
        {
            string TEMPLATE { get; }
            double FREQLOW { get; }
            double FREQHIGH { get; }
            string RANGEDESCR { get; }
            double LULCCODE { get; }
            double DBLOSS { get; }
            double OKAREA { get; }
            double OKSTREET { get; }
        }
        #endregion
    }
}
