namespace MitaTia.Tap7.Mapper
{
    /// <summary>
    /// Marks an annotation that an annotation layer holds.
    /// </summary>
    public interface IAnnotation
    {
    }
}
