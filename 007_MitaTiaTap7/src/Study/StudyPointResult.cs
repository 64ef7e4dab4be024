/*
 * Records the outcome at one study point and derives the received field and the CSV text from it.
 * Field_dBu is worked out on each read from the model result, the free-space result and the
 * optional land-use loss. GetCsv writes its columns in the same order as GetCsvHeader, and it
 * formats the numbers with the invariant culture so the decimal separator never clashes with the
 * comma delimiter.
 */
using System.Globalization;
using MitaTia.Tap7.Geo;
using MitaTia.Tap7.PropagationModel;

namespace MitaTia.Tap7.Study
{
    /// <summary>
    /// Outcome at one study point. Field_dBu is the free-space field less the model's loss when
    /// the model gives a loss, else the model's field, less any land-use loss.
    /// </summary>
    public class StudyPointResult : IStudyPointResult
    {
        public StudyPointResult(IWgs84PathPoint point, IPropagationModelResult result, IFreespaceResult freespace, double? landUseLoss_dB)
        {
            Point = point;
            Result = result;
            Freespace = freespace;
            LandUseLoss_dB = landUseLoss_dB;
        }

        public IWgs84PathPoint Point { get; private set; }

        public IPropagationModelResult Result { get; private set; }

        public IFreespaceResult Freespace { get; private set; }

        public double? LandUseLoss_dB { get; private set; }

        public double Field_dBu
        {
            get
            {
                // For example, a model loss of 20 dB with a free-space field of 80 dBu gives 60
                // dBu, and a model field of 55 dBu is taken as it is. A land-use loss of 3 dB then
                // makes these 57 and 52 dBu.
                var field_dBu = Result.IsValueLoss_dB ? Freespace.FreespaceField_dBu - Result.Value : Result.Value;
                // A null land-use loss counts as 0 dB.
                return field_dBu - (LandUseLoss_dB ?? 0.0);
            }
        }

        public string GetCsv()
        {
            // A null LandUseLoss_dB formats as an empty column, so the row keeps the header's
            // column count. Freespace and Result supply their own groups of columns.
            return string.Format(CultureInfo.InvariantCulture, "{0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}",
                Point.Distance_m, Point.Point.Latitude_deg, Point.Point.Longitude_deg, Point.Point.Elevation_m,
                Freespace.GetCsv(), Result.GetCsv(), LandUseLoss_dB, Field_dBu);
        }

        public string GetCsvHeader()
        {
            return "Distance (m), Latitude (deg), Longitude (deg), Elevation (m), " + Freespace.GetCsvHeader() + ", "
                   + Result.GetCsvHeader() + ", Land Use Loss (dB), Field (dBu)";
        }

        public override string ToString()
        {
            return string.Format(CultureInfo.InvariantCulture, "StudyPointResult: {0} m, Field={1} dBu, {2}", Point.Distance_m, Field_dBu, Result);
        }
    }
}
