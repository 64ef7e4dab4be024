/*
 * Declares one direction and reach as an azimuth and a distance; radial study parameters hold a
 * list of these.
 */
#region using
#endregion // using

namespace MitaTia.Tap7.Study
{
    public interface IPolarVector
    {
        double Azimuth_deg { get; }
        
        double Distance_m { get;}
    }
}
