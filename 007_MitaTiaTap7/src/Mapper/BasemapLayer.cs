/*
 * Pairs a Basemap with a visibility flag and a name so it can be listed as a layer. ToString
 * returns the name.
 */
using MitaTia.Tap7.Common.Utility.Extensions;

namespace MitaTia.Tap7.Mapper
{
    /// <summary>
    /// This class extends IBasemap so it can be used as a layer (displayed or not)
    /// </summary>
    public class BasemapLayer : IBasemapLayer
    {
        #region Constructors

        /// <summary>
        /// Starts hidden with an empty name and its own new Basemap with an empty URL, so Basemap
        /// is not null after this constructor.
        /// </summary>
        public BasemapLayer ( )
        {
            this.IsVisible          = false;
            this.Name               = string.Empty;
            this.Basemap            = new Basemap ( );
            this.Basemap.BasemapUrl = string.Empty;
        }

        public BasemapLayer (   IBasemapLayer basemapLayer )
        {
            basemapLayer.ThrowIfNull ( );
            this.IsVisible          = basemapLayer.IsVisible;
            this.Name               = basemapLayer.Name;
            // The copy shares the source's Basemap object instead of creating a new one, so
            // changing its URL affects both layers.
            this.Basemap            = basemapLayer.Basemap;
        }

        public BasemapLayer (   bool        isVisible, 
                                string      name, 
                                Basemap     basemap                             )
        {
            // Stores the given basemap as is; a null basemap is accepted here.
            this.IsVisible                  = isVisible;
            this.Name                       = name;
            this.Basemap                    = basemap;
        }

        #endregion

        #region Properties

        public bool             IsVisible   { get; set; }

        public string           Name        { get; set; }

        public Basemap          Basemap     { get; set; }
        
        #endregion

        #region Overridden methods

        public override string ToString()
        {
 	        return this.Name;
        }

        #endregion

    }
}
