/*
 * Declares one unique-value entry: the value as a string, its WPF Color and a description.
 */
using System.Windows.Media;

namespace MitaTia.Tap7.Mapper
{
    public interface IUniqueValue
    {
        string UniqueValueString { get; }

        Color UniqueValueColor { get; }

        string Description { get; }
    }
}
