/*
 * Coverage boundary defined by a shapefile path plus a field name and an object-typed field value.
 */
namespace MitaTia.Tap7.Domain.Project.CoverageArea
{
    public interface IShapefileCoverageBoundary : ICoverageBoundary
    {
        string Shapefile { get; set; }
        string FieldName { get; set; }
        object FieldValue { get; set; }
    }
}
