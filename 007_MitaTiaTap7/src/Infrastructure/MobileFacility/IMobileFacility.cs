/*
 * Declares a mobile facility with a transmitter and a settable Height_m, whose reference is
 * switched by IsAglReferencedHeight. CalcHeightMsl_m and CalcHeightAgl_m each take an elevation_m
 * from the caller.
 */
#region using
using MitaTia.Tap7.Infrastructure.Transmitter;
#endregion // using

namespace MitaTia.Tap7.Infrastructure.MobileFacility
{
    public interface IMobileFacility
    {
        string Description { get; }

        ITransmitter Transmitter { get; }

        double Height_m { get; set; }

        bool IsAglReferencedHeight { get; set; }

        double CalcHeightMsl_m(double elevation_m);

        double CalcHeightAgl_m(double elevation_m);        
    }    
}
