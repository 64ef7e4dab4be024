/*
 * A single coverage target with fixed X and Y coordinates and an editable description, comparable
 * to other target points.
 */
using System;

namespace MitaTia.Tap7.Domain.Project.CoverageArea
{
    public interface ICoverageTargetPoint : IEquatable<ICoverageTargetPoint>
    {
        double XCoordinate { get; }
        double YCoordinate { get; }
        string Description { get; set; }
    }
}
