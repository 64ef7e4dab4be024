namespace MitaTia.Tap7.Geo.GdalImplementation
{
    /// <summary>
    /// Geo Gdal implementation
    /// </summary>
    internal class NamespaceDoc
    {
    }
}
