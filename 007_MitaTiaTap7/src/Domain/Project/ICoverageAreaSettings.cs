/*
 * Holds the coverage geometry, a length unit string and a read-only study point count, comparable
 * for equality.
 */
using System;
using MitaTia.Tap7.Domain.Project.CoverageArea;

namespace MitaTia.Tap7.Domain.Project
{
    public interface ICoverageAreaSettings : IEquatable<ICoverageAreaSettings>
    {
        ICoverageGeometry Geometry { get; set; }

        int NumberStudyPoints { get; }

        string LengthUnits { get; set; }
    }
}
