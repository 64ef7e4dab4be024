/*
 * Base shape of every coverage geometry: a read-only study point count and a read-only bounding
 * extent.
 */
using MitaTia.Tap7.Geo;
namespace MitaTia.Tap7.Domain.Project.CoverageArea
{
    public interface ICoverageGeometry
    {
        int NumberStudyPoints { get; }
        IGeoBoundingBox Extent { get; }
    }
}
