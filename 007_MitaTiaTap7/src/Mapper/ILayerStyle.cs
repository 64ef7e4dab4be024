namespace MitaTia.Tap7.Mapper
{
    /// <summary>
    /// Marks a style that a map layer can draw with.
    /// </summary>
    public interface ILayerStyle
    {
    }
}
