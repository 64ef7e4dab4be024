/*
 * View options for a path study: distance and elevation unit strings and a BendLineOfSight flag,
 * with change notification.
 */
using System.ComponentModel;

namespace MitaTia.Tap7.Domain.Project
{
    public interface IPathStudyViewSettings : INotifyPropertyChanged
    {
        string DistanceDisplayUnits { get; set; }
        string ElevationDisplayUnits { get; set; }
        bool BendLineOfSight { get; set; }
    }
}
