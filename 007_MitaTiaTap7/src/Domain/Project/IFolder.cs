/*
 * A project item holding a mutable collection of child project items.
 */
using System.Collections;
using System.Collections.Generic;

namespace MitaTia.Tap7.Domain.Project
{
    public interface IFolder : IProjectItem
    {
       ICollection<IProjectItem> ProjectItems { get; }
    }
}
