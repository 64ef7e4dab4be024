/*
 * A named land use coding scheme mapping byte values to value descriptors; AddValue builds a
 * descriptor from a value and name, Add inserts an existing one, and both return a descriptor.
 */
using System.Collections.Generic;

namespace MitaTia.Tap7.Geo.LandUse
{
    public interface ILandUseEncodingScheme
    {
        string Name { get; set; }

        string Description { get; set; }

        string DisplayableName { get; set; }

        bool IsProtected { get; set; }

        IDictionary<byte, ILandUseValueDescriptor> ByValueTable { get; }
        IDictionary<byte, ILandUseValueDescriptor> AllByValueTable { get; }

        ILandUseValueDescriptor AddValue(byte value, string name);

        ILandUseValueDescriptor Add(ILandUseValueDescriptor descriptor);  

    }
}
