/*
 * A factory creates a builder from a coverage study, its study result, a layer name and a path.
 * The builder is disposable; it has Add for a single point result and Build for a whole
 * IStudyResult.
 */
#region using
using MitaTia.Tap7.Domain.Project;
#endregion // using

namespace MitaTia.Tap7.Study
{    
    public interface IStudyResultShapefileBuilderFactory
    {
        IStudyResultShapefileBuilder CreateBuilder(ICoverageStudy study, IStudyResult studyResult, string layerName, string path);
    }

    public interface IStudyResultShapefileBuilder : System.IDisposable
    {
        void Add(IStudyPointResult studyPointResult);

        void Build(IStudyResult studyResult);
    }
}
