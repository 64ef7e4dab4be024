/*
 * Declares a disposable, named check run against one constant-azimuth path that returns true or
 * false.
 */
#region using
using System;
using MitaTia.Tap7.Geo;
#endregion // using

namespace MitaTia.Tap7.Study
{
    public interface IStudyPathPreProcessor : IDisposable
    {
        string Name { get;  }

        bool Evaluate(IWgs84ConstantAzimuthPath path);        
    }
}
