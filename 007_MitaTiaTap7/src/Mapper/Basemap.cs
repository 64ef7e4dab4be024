/*
 * Wraps a single basemap URL string. The constructors start with an empty URL, copy the URL from
 * another IBasemap, or take a given URL.
 */
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Mapper
{
    /// <summary>
    /// This class provides the default implementation of IBasemap
    /// </summary>
    public class Basemap : IBasemap 
    {
        #region Constructors

        public Basemap ( )
        {
            this.BasemapUrl = string.Empty;
        }

        public Basemap ( IBasemap basemap )
        {
            // The source goes through ThrowIfNull before its URL is read.
            basemap.ThrowIfNull ( );
            this.BasemapUrl = basemap.BasemapUrl;
        }

        public Basemap ( string basemapUrl )
        {
            this.BasemapUrl = basemapUrl;
        }

        #endregion

        #region Properties

        public string BasemapUrl
        {
            get;
            set;
        }

        #endregion
    }
}
