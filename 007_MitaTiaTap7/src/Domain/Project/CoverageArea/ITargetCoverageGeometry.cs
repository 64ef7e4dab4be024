/*
 * Coverage geometry made of discrete target points, exposed as a read-only sequence and changed
 * through AddTarget, RemoveTarget and Clear.
 */
using System.Collections.Generic;

namespace MitaTia.Tap7.Domain.Project.CoverageArea
{
    public interface ITargetCoverageGeometry : ICoverageGeometry
    {
        IEnumerable<ICoverageTargetPoint> Targets { get; }

        void AddTarget(ICoverageTargetPoint point);
        bool RemoveTarget(ICoverageTargetPoint point);
        void Clear();
    }
}
