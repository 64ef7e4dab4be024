/*
 * Lists geographic and projected descriptors and turns a descriptor, name or EPSG code into a
 * spatial reference, with a WGS84 shortcut and direct coordinate creation from an EPSG code.
 */
using System.Collections.Generic;

namespace MitaTia.Tap7.Geo
{
    public interface ISpatialReferenceFactory
    {
        ICollection<ISpatialReferenceDescriptor> GetGeographicList();
        ICollection<ISpatialReferenceDescriptor> GetProjectedList();
        ISpatialReferenceDescriptor GetDescriptorByEpsg(int epsg);
        ISpatialReference Lookup(string name);
        ISpatialReference LookupByEpsg(int epsg);
        ISpatialReference Create(ISpatialReferenceDescriptor descriptor);
        ISpatialReference Wgs84SpatialReference { get; }
        ICoordinate CreateCoordinate(double x, double y, int epsg);
    }
}
