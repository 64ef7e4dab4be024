/*
 * One byte value within a scheme, with its names, a protection flag, a Tsb88 equivalent byte and a
 * link back to the scheme.
 */
namespace MitaTia.Tap7.Geo.LandUse
{
    public interface ILandUseValueDescriptor
    {
        int Id { get; set; }

        string SchemeName { get; set; }

        string Name { get; set; }

        string DisplayableName { get; set; }

        byte Value { get; set; }

        byte Tsb88Equivalent { get; set; }

        bool IsProtected { get; set; }

        ILandUseEncodingScheme Scheme { get; }
    }
}
