/*
 * Declares the study summary that a coverage layer carries: a task id, the transmitter name and
 * WGS84 latitude and longitude, the receiver name, the required field and the sensitivity.
 */
namespace MitaTia.Tap7.Mapper
{
    public interface IStudyInfo
    {
        string TaskID { get; }

        string TxName { get; }

        double TxLat_wgs84dd { get; }

        double TxLon_wgs84dd { get; }

        string RxName { get; }

        double RxRequiredField_dBu { get; }
        
        double RxSensitivity_dBm { get; }
    }
}
