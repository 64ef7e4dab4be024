namespace MitaTia.Tap7.Study
{
    /// <summary>
    /// Null processor that returns null.
    /// </summary>
    public class NullStudyPathPostProcessor : IStudyPathPostProcessor
    {
        #region IStudyPathPostProcessor Members

        /// <summary>
        /// Fixed name, used for example in timer descriptions.
        /// </summary>
        public string Name
        {
            get { return "NullStudyPathPostProcessor"; }
        }


        /// <summary>
        /// No-op (no operation) method. All parameters are disregarded.
        /// </summary>
        /// <returns>null</returns>
        public IStudyPathPostProcessorResult Evaluate (IStudyPathResult studyPathResult)
        {
            // Callers of a post-processor must accept a null result.
            return null;
        }


        #endregion
    }
}
