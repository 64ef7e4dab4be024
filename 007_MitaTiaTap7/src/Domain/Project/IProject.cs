/*
 * Top-level project item with a file name, last-modified time, a collection of child project items
 * and persistent settings, comparable to other projects.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace MitaTia.Tap7.Domain.Project
{
    public interface IProject : IProjectItem, IEquatable<IProject>
    {
        string Filename { get; set; }
        DateTime LastModified { get; set; }
        ICollection<IProjectItem> ProjectItems { get; }
        IPersistentProjectSettings PersistentSettings { get; }
    }
}
