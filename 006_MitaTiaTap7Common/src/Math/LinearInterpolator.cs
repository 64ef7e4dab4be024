using System;

namespace MitaTia.Tap7.Common.Math
{
  /// <summary>
  /// Stateless linear interpolation helpers.
  /// </summary>
  public static class LinearInterpolator
  {
    /// <summary>
    /// Using linear interpolation, find the Y value at X given 2 ( X, Y )
    /// where X1 &lt;= X &lt;= X2.
    /// Example: in the diagram below, x = 2, x1 = 1, x2 = 3 and y = 17, y1 = 13, y2 = 20; y'  = ?
    ///       o (3,20)
    ///      /.
    ///     / .
    ///    /  .   
    ///   /  (2,y')
    ///  /   . 
    /// (1,13)
    /// 
    /// </summary>
    /// <param name="x1">The previous X (independent) value where the equation is true</param>
    /// <param name="y1">The previous Y (dependent) value where the equation is true</param>
    /// <param name="x2">The next X (independent) value where the equation is true</param>
    /// <param name="y2">The next Y (dependent) value where the equation is true</param>
    /// <param name="x">The X value used to find the Y value</param>
    /// <returns>Y value where ( x1 &lt;= x &lt;= x2 )</returns>
    public static double Interpolate( double x1, 
                                      double y1, 
                                      double x2, 
                                      double y2, 
                                      double x )
    {
      double y;

      // Values outside [x1, x2] are clamped to the end values instead of being extrapolated.
      // Example from the diagram: x = 2 gives 13 + 7*1/2 = 16.5.
      if (x <= x1)
        y = y1;
      else if (x >= x2)
        y = y2;
      else
      {
        var deltaX = (x2 - x1);
        // Guards division by a (near) zero span. Reached only when x1 < x < x2, so the span cannot
        // actually be zero here.
        if (System.Math.Abs(deltaX - 0.0) > 5e-323)
          y = y1 + ((y2 - y1) * (x - x1)) / deltaX;
        else
          y = x1;
      }

      return y;
    }
  }
}
