/*
 * Topo sampling settings: a step as value plus unit with a read-only metre form, a list of
 * effective curvatures, an interpolation name and a catalog referenced by name and nullable Guid.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace MitaTia.Tap7.Domain.Project
{
    public interface ITopoSettings : INotifyPropertyChanged, IEquatable<ITopoSettings>
    {
        double Step_m { get; }

        double Step { get; set; }

        string StepUnits { get; set; }

        IList<double> EffectiveCurvatures { get; }

        string Interpolation { get; set; }

        string TopoCatalogName { get; set; }

        Guid? TopoCatalogId { get; set; }

    }
}
