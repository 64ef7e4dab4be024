namespace MitaTia.Tap7.Domain.Project.CoverageArea
{
    /// <summary>
    /// Marks the boundary that limits a coverage area.
    /// </summary>
    public interface ICoverageBoundary
    {
    }
}
