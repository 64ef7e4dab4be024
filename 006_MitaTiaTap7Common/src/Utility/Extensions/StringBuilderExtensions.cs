using System.Text;

namespace MitaTia.Tap7.Common.Utility.Extensions
{
    /// <summary>
    /// Indented lines for the dataset details text.
    /// </summary>
    public static class StringBuilderExtensions
    {
        public static StringBuilder IndentAppendLine(this StringBuilder sb, string indent, string text)
        {
            return sb.Append(indent).AppendLine(text);
        }
    }
}
