using MitaTia.Tap7.Geo;

namespace MitaTia.Tap7.Study
{
    /// <summary>
    /// Null path preprocesssor that returns 'true' on each call to <see cref="Evaluate"/>.
    /// </summary>
    public class NullStudyPathPreProcessor : IStudyPathPreProcessor
    {
        #region IStudyPathPreProcessor Members

        /// <summary>
        /// Holds nothing, so there is nothing to release.
        /// </summary>
        public void Dispose ()
        {
        }

        public string Name
        {
            get { return "NullStudyPathPreProcessor"; }
        }

        /// <summary>
        /// Leaves the path untouched and always accepts it.
        /// </summary>
        public bool Evaluate (IWgs84ConstantAzimuthPath path)
        {
            return true;
        }

        #endregion
    }
}
