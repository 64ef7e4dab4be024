/*
 * Identity shared by everything in a project: a Guid id, name, description, engineer, creation
 * time and a settable Parent link.
 */
using System;

namespace MitaTia.Tap7.Domain.Project
{
    public interface IProjectItem : IEquatable<IProjectItem>
    {
        Guid Id { get; set; }
        string Name { get; set; }
        string Description { get; set; }
        IProjectItem Parent { get; set; }
        string Engineer { get; set; }
        DateTime Created { get; set; }
    }
}
