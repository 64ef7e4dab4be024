/*
 * Converts byte class codes to and from Nlcd2011 codes and gives a displayable text for a code,
 * under a scheme name.
 */
namespace MitaTia.Tap7.Geo
{
    public interface ILulcEncoding
    {
        byte ToNlcd2011(byte b);
        byte FromNlcd2011(byte b);
        string SchemeName { get; }
        string ToDisplayable(byte b);
    }
}
