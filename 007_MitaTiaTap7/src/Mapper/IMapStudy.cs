/*
 * Declares a map study as a file path plus the list of its layers.
 */
using System.Collections.Generic;

namespace MitaTia.Tap7.Mapper
{
    public interface IMapStudy
    {
        string Filepath { get; }

        IList<ILayer> Layers { get; }
    }
}
