/*
 * Declares a layer style that colours features by one named field, with one IUniqueValue entry per
 * listed value.
 */
using System.Collections.Generic;
using MitaTia.Tap7.Mapper.Types;

namespace MitaTia.Tap7.Mapper
{
    public interface IUniqueValueStyle : ILayerStyle
    {
        string FieldName { get; }

        IList<IUniqueValue> UniqueValues { get; }
    }
}
