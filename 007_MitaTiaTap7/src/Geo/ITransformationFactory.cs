/*
 * Internal and marked Obsolete; creates a transform between two spatial references given both of
 * them.
 */
using System;

namespace MitaTia.Tap7.Geo
{
    [Obsolete]
    internal interface ITransformationFactory
    {
        ICoordinateTransform CreateTransformation(ISpatialReference fromSrs, ISpatialReference toSrs);
    }
}
