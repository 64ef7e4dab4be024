/*
 * Holds coverage-study display preferences: color, stroke thickness and opacity for study
 * geometry, color and size for fixed facility sites, a target size, and a nullable Guid for the
 * last coverage transmit fixed facility.
 */
using System;
using System.Windows.Media;

namespace MitaTia.Tap7.Domain
{
   public interface ICoverageStudyPreferences : ISettings, IEquatable<ICoverageStudyPreferences>
   {
      PreferenceSetting<Color> StudyGeometryColor { get; }
      PreferenceSetting<double> StudyGeometryStrokeThickness { get; }
      PreferenceSetting<double> StudyGeometryOpacity { get; }
      PreferenceSetting<Color> FixedFacilitySiteColor { get; }
      PreferenceSetting<double> FixedFacilitySiteSize { get; }
      PreferenceSetting<double> TargetSize { get; }
      Guid? LastCoverageTransmitFixedFacility { get; set; }
   }
}
