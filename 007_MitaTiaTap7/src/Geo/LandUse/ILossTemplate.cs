/*
 * A loss template's fixed Guid id, editable name and description and protection flag, with change
 * notification and equality.
 */
using System;
using System.ComponentModel;

namespace MitaTia.Tap7.Geo.LandUse
{
    public interface ILossTemplate : IEquatable<ILossTemplate>, INotifyPropertyChanged
    {
        Guid Id { get; }

        string Name { get; set; }

        string Description { get; set; }

        bool IsProtected { get; set; }
    }
}
