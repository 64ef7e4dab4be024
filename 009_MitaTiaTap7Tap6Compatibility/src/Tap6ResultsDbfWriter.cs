/*
 * Writes TAP6-style result records to a DBF file named from the task id in a given output folder.
 * The constructor checks the folder and builds the default record description from the propagation
 * model and the task type. For a new file it defines an 11-field schema and writes a
 * transmitter-site row first. When the file already exists and overwriting is off, it only opens a
 * writer on it, with no schema set and no site row. The WriteResult overloads and
 * WriteResultObjects write one record each, with the values in schema order. Close and Dispose
 * release the writer, after which every write throws InvalidOperationException.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using DotNetDBF;
using MitaTia.Tap7.Common.IO;
using MitaTia.Tap7.Common.Utility;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Geo;

namespace MitaTia.Tap7.Tap6Compatibility
{
    public class Tap6ResultsDbfWriter : IDisposable
    {
        /// <summary>
        /// Null before the constructor opens the file and again after Close; the write methods
        /// check for this.
        /// </summary>
        private DBFWriter _dbfWriter;

        public Tap6ResultsDbfWriter(Tap6Task task, String outputFolder, Boolean overwriteExisting)
        {
            task.ThrowIfNull();
            if (String.IsNullOrWhiteSpace(outputFolder))
                throw new ArgumentException("Output folder must be explicitly specified");
            // The existence check comes before the read-only check, so a missing folder raises
            // DirectoryNotFoundException and not ArgumentException.
            Validate.Require<DirectoryNotFoundException>(Directory.Exists(outputFolder), "Output folder does not exist" + outputFolder);
            Validate.Require<ArgumentException>(!DirUtility.IsDirReadonly(outputFolder), "Cannot write to output folder " + outputFolder);

            String typeStr;
            // Contour, radial-threshold and target-threshold tasks are all tagged "RAD"; only
            // tile-threshold tasks get "TIL".
            switch (task.TaskType)
            {
                case Tap6TaskType.Contour:
                    typeStr = "RAD";
                    break;
                case Tap6TaskType.RadialThreshold:
                    typeStr = "RAD";
                    break;
                case Tap6TaskType.TargetThreshold:
                    typeStr = "RAD";
                    break;
                case Tap6TaskType.TileThreshold:
                    typeStr = "TIL";
                    break;
                default:
                    throw new ArgumentException("Unknown task type");
            }

            RecordDescription = task.PropagationModel.ShortName + " " + typeStr;
            // The task id is zero-padded to at least seven digits. For example, id 1234 gives
            // "R0001234.DBF".
            var fName = String.Format("R{0:0000000}.DBF", task.TaskId);
            var fullPath = Path.Combine(outputFolder, fName);
            DbfPath = fullPath;
            if (File.Exists(fullPath))
            {
                // With overwriting on, the old file is deleted and the code falls through to
                // create a fresh file with a site row.
                if (overwriteExisting)
                {
                    File.Delete(fullPath);
                }
                else
                {
                    // This path skips CreateDbf and WriteTxSite, so the writer's Fields are not
                    // assigned here and no site row is added.
                    _dbfWriter = new DBFWriter(fullPath);
                    return;
                }
            }

            // CreateDbf must come first: WriteTxSite returns silently while the writer is null.
            CreateDbf(DbfPath);
            WriteTxSite(task);
        }

        public String DbfPath
        {
            get;
            private set;
        }

        public String RecordDescription
        {
            get;
            private set;
        }

        public void Close()
        {
            // Setting the field to null after Dispose makes repeated Close or Dispose calls
            // no-ops.
            if (_dbfWriter != null) _dbfWriter.Dispose();
            _dbfWriter = null;
        }

        public void WriteResult(Double luLoss, Int32 luCode, Double mElevation, String   description,
            Double degLat, Double degLon, Double degAz, Double mDist, Double dbuField, Int32 warningLevel, Int32 warningCode)
        {
            if (_dbfWriter == null)
                throw new InvalidOperationException("DBF writer is null");
            // The order of the values must match the field order in CreateDbf, because the record
            // is positional.
            var lst = new List<object>()
            {
                luLoss,
                luCode,
                mElevation,
                description,
                degLat,
                degLon,
                degAz,
                mDist,
                dbuField,
                warningLevel,
                warningCode,
            };
            _dbfWriter.WriteRecord(lst.ToArray());
        }

        public void WriteResult(Double luLoss, Int32 luCode, Double mElevation, Double degLat,
            Double degLon, Double degAz, Double mDist, Double dbuField, Int32 warningLevel, Int32 warningCode)
        {
            // Uses RecordDescription as the description; for a contour task this is the model's
            // ShortName followed by " RAD".
            WriteResult(luLoss, luCode, mElevation, RecordDescription, degLat, degLon, degAz, mDist, dbuField, warningLevel, warningCode);
        }

        /// <summary>
        /// Same positional record as WriteResult, but the values are passed untyped with no checks
        /// here; converting them to the column types is left to DBFWriter.
        /// </summary>
        public void WriteResultObjects(
            object luLoss,
            object luCode,
            object mElevation,
            object description,
            object degLat,
            object degLon,
            object degAz,
            object mDist,
            object dbuField,
            object warningLevel,
            object warningCode)
        {
            if (_dbfWriter == null)
                throw new InvalidOperationException("DBF writer is null");
            var lst = new List<object>()
            {
                luLoss,
                luCode,
                mElevation,
                description,
                degLat,
                degLon,
                degAz,
                mDist,
                dbuField,
                warningLevel,
                warningCode,
            };

            _dbfWriter.WriteRecord(lst.ToArray());
        }

        private void CreateDbf(String fpath)
        {
            var fields = new List<DBFField>();
            // DBFField arguments are name, type, total width and decimal places. Width 6 with 2
            // decimals fits values such as -99.99 or 999.99, because the sign and the point count
            // in the width.
            fields.Add(new DBFField("RDB_LULOSS", NativeDbType.Numeric, 6, 2));
            fields.Add(new DBFField("RDB_LUCODE", NativeDbType.Numeric, 3, 0));
            fields.Add(new DBFField("RDB_ELV", NativeDbType.Numeric, 10, 4));
            fields.Add(new DBFField("RDB_DESC", NativeDbType.Char, 30));
            fields.Add(new DBFField("RDB_LAT", NativeDbType.Numeric, 15, 10));
            fields.Add(new DBFField("RDB_LON", NativeDbType.Numeric, 15, 10));
            fields.Add(new DBFField("RDB_AZ", NativeDbType.Numeric, 15, 10));
            fields.Add(new DBFField("RDB_DIS", NativeDbType.Numeric, 10, 4));
            fields.Add(new DBFField("RDB_VAL", NativeDbType.Numeric, 10, 4));
            // Width 1 with no decimals leaves room for a single digit, so warning levels are
            // expected to be 0 to 9.
            fields.Add(new DBFField("RDB_WRNLVL", NativeDbType.Numeric, 1, 0));
            fields.Add(new DBFField("RDB_WRNING", NativeDbType.Numeric, 11, 0));

            _dbfWriter = new DBFWriter(fpath);
            // The fields are assigned right after the writer is created and before any WriteRecord
            // call, including the site row written next.
            _dbfWriter.Fields = fields.ToArray();
        }

        public void Dispose()
        {
            Close();
        }

        private void WriteTxSite(Tap6Task task)
        {
            if (_dbfWriter == null)
                return;
            IWgs84Point loc = task.Fac.Location;
            // "TX SIT" is joined to the facility description with no separator; the resulting text
            // goes into the 30-character RDB_DESC column.
            var desc = "TX SIT" + task.Fac.Description;
            // The site row carries the facility elevation and coordinates, with zero for loss,
            // code, azimuth, distance, field value and warnings.
            WriteResult(0.0, 0, loc.Elevation_m, desc, loc.Latitude_deg, loc.Longitude_deg, 0.0, 0.0, 0.0, 0, 0);
        }
    }
}
