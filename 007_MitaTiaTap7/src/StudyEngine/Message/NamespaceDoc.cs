namespace MitaTia.Tap7.StudyEngine.Message
{
    using MitaTia.Tap7.Common;

    /// <summary>
    /// This namespace contains messages used for coverange studies and used in remote engine scenarios.
    /// </summary>
    [DocumentLocation(DocumentLocation = "DevDoc/Mitatia.Tap7.Core.docx", Description = "Core requirements")]
    internal class NamespaceDoc
    {
    }
}
