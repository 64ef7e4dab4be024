/*
 * Holds descriptive data for one study: a task id, the transmitter's name and position, the
 * receiver's name, required field and sensitivity, a coverage flag and two optional coordinates.
 * The three constructors set different subsets of these values, while Copy transfers all ten from
 * another StudyInfoEx. Nothing is validated, and neither pair of latitude and longitude is derived
 * from the other.
 */
using System.Linq;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Mapper
{
    public class StudyInfoEx : IStudyInfo
    {
        #region Constructors

        /// <summary>
        /// Basic constructor that initializes everything to a value
        /// </summary>
        public StudyInfoEx ( )
        {
            // Each of the ten properties gets a value here: strings are empty, doubles are 0.0,
            // IsCoverage is false, and the nullable TxLat_dd and TxLon_dd are null.
            this.TaskID                         = string.Empty;
            this.TxName                         = string.Empty; 
            this.TxLat_wgs84dd                  = 0.0;
            this.TxLon_wgs84dd                  = 0.0;
            this.RxName                         = string.Empty;
            this.RxRequiredField_dBu            = 0.0;
            this.RxSensitivity_dBm              = 0.0;
            this.IsCoverage                     = false;
            this.TxLat_dd                       = null;
            this.TxLon_dd                       = null;
        }

        /// <summary>
        /// Clone constructor
        /// </summary>
        public StudyInfoEx ( IStudyInfo studyInfo )
        {
            // Only seven values are read from the source. TxLat_dd and TxLon_dd stay null and
            // IsCoverage stays false in the new object, whatever the source holds.
            studyInfo.ThrowIfNull ( );
            this.TaskID                         = studyInfo.TaskID;
            this.TxName                         = studyInfo.TxName; 
            this.TxLat_wgs84dd                  = studyInfo.TxLat_wgs84dd;
            this.TxLon_wgs84dd                  = studyInfo.TxLon_wgs84dd;
            this.RxName                         = studyInfo.RxName;
            this.RxRequiredField_dBu            = studyInfo.RxRequiredField_dBu;
            this.RxSensitivity_dBm              = studyInfo.RxSensitivity_dBm;
        }

        /// <summary>
        /// Full constructor
        /// </summary>
        public StudyInfoEx ( string taskID, string txName, double txLat_wgs84dd, double txLon_wgs84dd, string rxName, double rxRequiredField_dBu, double rxSensitivity_dBm          )
        {
            // Sets the same seven values as the clone constructor. The other three keep their type
            // defaults: null for the nullable coordinates and false for IsCoverage.
            this.TaskID                         = taskID;
            this.TxName                         = txName; 
            this.TxLat_wgs84dd                  = txLat_wgs84dd;
            this.TxLon_wgs84dd                  = txLon_wgs84dd;
            this.RxName                         = rxName;
            this.RxRequiredField_dBu            = rxRequiredField_dBu;
            this.RxSensitivity_dBm              = rxSensitivity_dBm;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Nullable, so null means no value is given. TxLat_wgs84dd below is a separate plain
        /// double, and neither is computed from the other.
        /// </summary>
        public double?              TxLat_dd            { get; set; }

        public double?              TxLon_dd            { get; set; }

        public bool                 IsCoverage          { get; set; }

        public string               TaskID              { get; set; }
    
        public string               TxName              { get; set; }
    
        public double               TxLat_wgs84dd       { get; set; }

        public double               TxLon_wgs84dd       { get; set; }
    
        public string               RxName              { get; set; }
    
        public double               RxRequiredField_dBu { get; set; }
    
        public double               RxSensitivity_dBm        { get; set; }
    
        #endregion

        #region Implentation

        /// <summary>
        /// Copy properties from another instance
        /// </summary>
        /// <param name="from"></param>
        public void Copy ( StudyInfoEx from )
        {
            // Unlike the clone constructor, Copy takes all ten properties, including the nullable
            // coordinates and IsCoverage, and overwrites this instance in place. A null argument
            // throws NullReferenceException on this first read, before any property changes.
            this.TaskID                 = from.TaskID;
            this.TxName                 = from.TxName;
            this.TxLat_wgs84dd          = from.TxLat_wgs84dd;
            this.TxLon_wgs84dd          = from.TxLon_wgs84dd;
            this.TxLat_dd               = from.TxLat_dd;
            this.TxLon_dd               = from.TxLon_dd;
            this.RxName                 = from.RxName;
            this.RxRequiredField_dBu    = from.RxRequiredField_dBu;
            this.RxSensitivity_dBm      = from.RxSensitivity_dBm;
            this.IsCoverage             = from.IsCoverage;
        }

        #endregion
    }
}
