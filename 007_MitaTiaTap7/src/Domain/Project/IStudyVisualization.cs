/*
 * A project item with a last-modified time and a mutable collection of file name strings.
 */
using System;
using System.Collections.Generic;

namespace MitaTia.Tap7.Domain.Project
{
    public interface IStudyVisualization : IProjectItem
    {
        DateTime LastModified { get; set; }

        ICollection<string> Files { get; }
    }
}
