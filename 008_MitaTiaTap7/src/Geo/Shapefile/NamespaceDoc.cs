namespace MitaTia.Tap7.Geo.Shapefile
{
    /// <summary>
    /// Shapefile Builder classes.
    /// </summary>
    class NamespaceDoc
    {
    }
}
