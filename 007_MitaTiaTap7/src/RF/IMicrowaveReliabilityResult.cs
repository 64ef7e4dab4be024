/*
 * Declares the reliability of one path as outage and reliability proportions, together with the
 * composite fade margin result it carries.
 */
#region using

#endregion // using

namespace MitaTia.Tap7.RF
{
    public interface IMicrowaveReliabilityResult
    {
        ICompositeFadeMarginResult CompositeFadeMargin { get; }
        
        double OutageProportion { get; }
        
        double ReliabilityProportion { get; }
    }
}
