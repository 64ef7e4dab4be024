/*
 * Adds to a project item the study's file name with and without extension, modification and last
 * run times, run duration and a collection of visualizations.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MitaTia.Tap7.Domain.Project
{
    public interface IStudy : IProjectItem, IEquatable<IStudy>
    {
        string Filename { get; set; }

        string FilenameNoExt { get; set; }

        DateTime LastModified { get; set; }

        DateTime LastRun { get; set; }

        TimeSpan LastRunElapsed { get; set; }

        ICollection<IStudyVisualization> Visualizations { get; }
    }
}
