/*
 * Declares a disposable vector source with a name, a path, a Files sequence of strings and a
 * Layers sequence of IVectorLayer.
 */
using System;
using System.Collections.Generic;

namespace MitaTia.Tap7.Geo.Vector
{
    public interface IVectorSource : IDisposable
    {
        string Name { get; }

        string Path { get; }

        IEnumerable<string> Files { get; }

        IEnumerable<IVectorLayer> Layers { get; }
    }
}
