/*
 * Describes a map layer built on a shapefile: visibility, opacity, file path, name, render mode,
 * mouse-tip settings, an active style and a list of styles. It carries the same settings as
 * CoverageLayer except the study information. Three constructors set defaults, copy another
 * IShapefileLayer, or take each value directly. No value is checked, and ToString returns Name.
 */
using System.Collections.Generic;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Mapper.Types;

namespace MitaTia.Tap7.Mapper
{
    /// <summary>
    /// This class provides the default implementation of an IShapefileLayer
    /// </summary>
    public class ShapefileLayer : IShapefileLayer
    {
        #region Constructors

        /// <summary>
        /// The defaults leave ActiveStyle and Styles null. Only the seven scalar and string
        /// settings get values.
        /// </summary>
        public ShapefileLayer ( )
        {
            this.IsVisible                              = false;
            // 255 is the largest value a byte holds, but the int property does not limit the
            // range; values outside 0 to 255 are not rejected anywhere in this class.
            this.Opacity                                = 255;
            this.ShapefilePath                          = string.Empty;
            this.Name                                   = string.Empty;
            this.ShapefileRenderMode                    = ShapefileRenderModeType.Auto;
            // Mouse tips start off and MouseTipField is empty, so no field is named for them until
            // a caller sets one.
            this.UseMouseTips                           = false;
            this.MouseTipField                          = string.Empty;

        }

        public ShapefileLayer ( IShapefileLayer shapefileLayer )
        {
            shapefileLayer.ThrowIfNull ( );
            this.IsVisible                              = shapefileLayer.IsVisible;
            this.Opacity                                = shapefileLayer.Opacity;
            this.ShapefilePath                          = shapefileLayer.ShapefilePath;
            this.Name                                   = shapefileLayer.Name;
            this.ShapefileRenderMode                    = shapefileLayer.ShapefileRenderMode;
            this.UseMouseTips                           = shapefileLayer.UseMouseTips;
            this.MouseTipField                          = shapefileLayer.MouseTipField;
            // ActiveStyle and the Styles list are shared by reference with the source, so the copy
            // is shallow. Changing a style or the list through one layer changes it for both.
            this.ActiveStyle                            = shapefileLayer.ActiveStyle;
            this.Styles                                 = shapefileLayer.Styles;
        }

        /// <param name="activeStyle">Active style</param>
        /// <param name="styles">List of styles</param>
        public ShapefileLayer ( bool                    isVisible, 
                                int                     opacity,
                                string                  shapefilePath, 
                                string                  name,
                                ShapefileRenderModeType shapefileRenderMode,
                                bool                    useMouseTips,
                                string                  mouseTipField,
                                ILayerStyle             activeStyle,
                                IList<ILayerStyle>      styles                      )
        {
            // Every argument is stored as given, including nulls and an out-of-range opacity.
            // Nothing requires ActiveStyle to be one of the entries in Styles.
            this.IsVisible                              = isVisible;
            this.Opacity                                = opacity;
            this.ShapefilePath                          = shapefilePath;
            this.Name                                   = name;
            this.ShapefileRenderMode                    = shapefileRenderMode;
            this.UseMouseTips                           = useMouseTips;
            this.MouseTipField                          = mouseTipField;
            this.ActiveStyle                            = activeStyle;
            this.Styles                                 = styles;
        }

        #endregion

        #region Properties

        public bool                 IsVisible           { get; set; }

        public int                  Opacity             { get; set; }

        public string               ShapefilePath       { get; set; }

        public string               Name                { get; set; }

        public ShapefileRenderModeType ShapefileRenderMode  { get; set; }

        public bool                 UseMouseTips        { get; set; }

        public string               MouseTipField       { get; set; }

        public ILayerStyle          ActiveStyle         { get; set; }
        
        public IList<ILayerStyle>   Styles              { get; set; }

        #endregion

        #region Overridden methods

        /// <summary>
        /// Returns Name, which is the empty string for a layer built with the default constructor.
        /// </summary>
        public override string ToString ( )
        {
            return this.Name;
        }

        #endregion

    }
}
