using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Mapper
{
    /// <summary>
    /// This class provides the default implementation of IAnnotation
    /// </summary>
    public class Annotation : IAnnotation
    {
        #region Constructors

        public Annotation ( )
        {
        }

        /// <summary>
        /// This constructor only rejects a null argument. No members are read from it.
        /// </summary>
        public Annotation ( IAnnotation annotation )
        {
            annotation.ThrowIfNull ( );
        }

        #endregion
    }
}
