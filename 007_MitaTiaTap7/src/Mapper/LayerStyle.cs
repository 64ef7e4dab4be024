using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Mapper
{
    /// <summary>
    /// This is the default implementation of an ILayerStyle instance
    /// </summary>
    public class LayerStyle: ILayerStyle
    {
        #region Constructors

        public LayerStyle ( )
        {
        }

        /// <summary>
        /// This constructor only rejects a null argument. No members are read from it.
        /// </summary>
        public LayerStyle ( ILayerStyle layerStyle )
        {
            layerStyle.ThrowIfNull ( );
        }

        #endregion
    }
}
