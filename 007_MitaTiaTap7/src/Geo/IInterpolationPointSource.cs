/*
 * Supplies a neighbour value at offset dx, dy, reporting through success whether one was
 * available.
 */
using System;

namespace MitaTia.Tap7.Geo
{
    public interface IInterpolationPointSource<out T> where T : struct, IConvertible
    {
        T PointValue(int dx, int dy, out bool success);
    }
}
