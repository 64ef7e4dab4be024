/*
 * Path whose points carry full IWgs84Point values, redeclaring Path, StartPt and EndPt with the
 * richer types, so implementers supply both forms.
 */
using System.Collections.Generic;


namespace MitaTia.Tap7.Geo
{
    public interface IWgs84ConstantAzimuthPath : IWgs84ConstantAzimuthPathBasic
    {
        IList<IWgs84PathPoint> Path { get; }

        IWgs84PathPoint StartPt { get; }

        IWgs84PathPoint EndPt { get; }
    }
}
