/*
 * Declares a shapefile layer that also carries the IStudyInfo summary of the study behind it.
 */
namespace MitaTia.Tap7.Mapper
{
    public interface ICoverageLayer : IShapefileLayer
    {
        IStudyInfo StudyInformation { get; }
    }
}
