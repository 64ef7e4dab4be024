/*
 * Holds Fresnel numbers and ratios in get-only lists that are edited in place, with change
 * notification and equality.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace MitaTia.Tap7.Domain.Project
{
    public interface IFresnelSettings : INotifyPropertyChanged, IEquatable<IFresnelSettings>
    {
        IList<int> Numbers { get; }
        IList<double> Ratios { get; }
    }
}
