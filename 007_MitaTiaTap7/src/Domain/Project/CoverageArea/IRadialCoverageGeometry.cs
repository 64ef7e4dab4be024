/*
 * Coverage geometry built from a set of azimuth-and-distance radials sampled at a study step;
 * callers read Radials as a plain sequence and change the set through AddRadial, RemoveRadial and
 * Clear.
 */
using System.Collections.Generic;
using MitaTia.Tap7.Geo;
namespace MitaTia.Tap7.Domain.Project.CoverageArea
{
    public interface IRadialCoverageGeometry : ICoverageGeometry
    {
        /// <summary>
        /// Read-only, unlike the settable StudyStep value and StudyStepUnits string pair.
        /// </summary>
        double StudyStep_m { get; }
        double StudyStep { get; set; }
        string StudyStepUnits { get; set; }
        IEnumerable<IAzimuthAndDistance> Radials { get; }
        IAzimuthAndDistance AddRadial(IAzimuthAndDistance radial);
        bool RemoveRadial(IAzimuthAndDistance radial);
        void Clear();

        bool IsContour { get; set; }
        double ContourPercentage { get; set; }
        double ContourFraction { get; set; }
    }
}
