/*
 * Declares one class break as a numeric Level paired with a WPF Color and a description.
 */
using System.Windows.Media;

namespace MitaTia.Tap7.Mapper
{
    public interface IClassbreak
    {
        double Level { get; }

        Color LevelColor { get; }

        string Description { get; }
    }
}
