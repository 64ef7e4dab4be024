/*
 * Declares the members every map layer shares: a visibility flag and a name.
 */
namespace MitaTia.Tap7.Mapper
{
    public interface ILayer
    {
        bool IsVisible { get; }

        string Name { get; }
    }
}
