/*
 * Declares a layer style that colours features by one named field, using a list of class breaks.
 */
using System.Collections.Generic;
using MitaTia.Tap7.Mapper.Types;

namespace MitaTia.Tap7.Mapper
{
    public interface IClassbreakStyle : ILayerStyle
    {
        string FieldName { get; }

        IList<IClassbreak> Classbreaks { get; }
    }
}
