/*
 * Holds a map study's file path and its list of layers.
 */
using System.Collections.Generic;
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Mapper
{
    /// <summary>
    /// This class is the default implementation of a map study
    /// </summary>
    public class MapStudy : IMapStudy
    {
        #region Constructors

        public MapStudy ( )
        {
            // Layers stays null after this constructor; only the file path is set, to an empty
            // string.
            this.Filepath           = string.Empty;
        }

        public MapStudy (   IMapStudy           mapStudy )
        {
            mapStudy.ThrowIfNull ( );
            this.Filepath           = mapStudy.Filepath;
            // Shares the source's Layers list rather than copying it, so both studies see the same
            // layers and the same changes to them.
            this.Layers             = mapStudy.Layers;
        }

        public MapStudy (   string              filepath,
                            IList<ILayer>       layers )
        {
            this.Filepath           = filepath;
            this.Layers             = layers;
        }

        #endregion

        #region Properties

        public string Filepath
        {
            get;
            set;
        }

        public IList<ILayer> Layers
        {
            get;
            set;
        }

        #endregion
    }
}
