/*
 * Declares bit flags for a raster band's mask status, plus GDAL-backed spatial reference and
 * coordinate transform interfaces that each expose their underlying OSR object.
 */
using System;
using OSGeo.OSR;

namespace MitaTia.Tap7.Geo.GdalImplementation
{
    [Flags]
    enum GdalBandMaskStatusFlags
    {
        GmfAllValid = 0x01,
        GmfPerDataset = 0x02,
        GmfAlpha = 0x04,
        GmfNodata = 0x08
    } 

    internal interface IGdalSpatialReference : ISpatialReference, ISpatialReferenceDescriptor
    {
        SpatialReference OsrSrs { get; }
    }

    internal interface IGdalCoordinateTransform : ICoordinateTransform
    {
        CoordinateTransformation OsrXform { get; }
    }
}
