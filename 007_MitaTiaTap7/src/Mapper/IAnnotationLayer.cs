/*
 * Declares a map layer that adds a list of IAnnotation items to the ILayer visibility flag and
 * name.
 */
using System.Collections.Generic;
using MitaTia.Tap7.Mapper.Types;

namespace MitaTia.Tap7.Mapper
{
    public interface IAnnotationLayer : ILayer
    {
        IList<IAnnotation> Annotations { get; }
    }
}
