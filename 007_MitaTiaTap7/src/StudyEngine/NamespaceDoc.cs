namespace MitaTia.Tap7.StudyEngine
{
    using MitaTia.Tap7.Common;

    /// <summary>
    /// The study engine namespace in the TAP 7 Business Logic Layer.
    /// </summary>
    /// <remarks>
    /// Does not contain database or GIS code, only TAP 7-specific things.
    /// </remarks>
    [DocumentLocation(DocumentLocation = "DevDoc/Mitatia.Tap7.Core.SE.docx", Description = "Core Engine requirements")]
    internal class NamespaceDoc
    {
    }
}
