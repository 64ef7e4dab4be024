/*
 * Describes a coverage layer built on a shapefile: visibility, opacity, file path, name, render
 * mode, mouse-tip settings, study information and styles. Three constructors set defaults, copy
 * another ICoverageLayer, or take each value directly. All properties stay writable and no value
 * is checked, and ToString returns Name.
 */
using System.Collections.Generic;
using MitaTia.Tap7.Common.Utility.Extensions;
using MitaTia.Tap7.Mapper.Types;

namespace MitaTia.Tap7.Mapper
{
    /// <summary>
    /// This class is the default implementation of all coverage layers
    /// </summary>
    public class CoverageLayer : ICoverageLayer
    {
        #region Constructors

        /// <summary>
        /// The defaults leave StudyInformation, ActiveStyle and Styles null. Only the seven scalar
        /// and string settings get values.
        /// </summary>
        public CoverageLayer ( )
        {
            this.IsVisible                              = false;
            // 255 is the largest value a byte holds, but the int property itself does not limit
            // the range; values outside 0 to 255 are not rejected anywhere in this class.
            this.Opacity                                = 255;
            this.ShapefilePath                          = string.Empty;
            this.Name                                   = string.Empty;
            this.ShapefileRenderMode                    = ShapefileRenderModeType.Auto;
            // Mouse tips start off and MouseTipField is empty, so no field is named for them until
            // a caller sets one.
            this.UseMouseTips                           = false;
            this.MouseTipField                          = string.Empty;

        }

        /// <summary>
        /// Unlike the default constructor, this constructor also fills StudyInformation,
        /// ActiveStyle and Styles, copying them from the source.
        /// </summary>
        public CoverageLayer ( ICoverageLayer coverageLayer )
        {
            coverageLayer.ThrowIfNull ( );
            this.IsVisible                              = coverageLayer.IsVisible;
            this.Opacity                                = coverageLayer.Opacity;
            this.ShapefilePath                          = coverageLayer.ShapefilePath;
            this.Name                                   = coverageLayer.Name;
            this.ShapefileRenderMode                    = coverageLayer.ShapefileRenderMode;
            this.UseMouseTips                           = coverageLayer.UseMouseTips;
            this.MouseTipField                          = coverageLayer.MouseTipField;
            // StudyInformation, ActiveStyle and the Styles list are shared by reference with the
            // source, so the copy is shallow. Editing a style through one layer edits it for both.
            this.StudyInformation                       = coverageLayer.StudyInformation;
            this.ActiveStyle                            = coverageLayer.ActiveStyle;
            this.Styles                                 = coverageLayer.Styles;
        }

        /// <param name="studyInformation">IStudyInfo</param>
        /// <param name="activeStyle">Active style</param>
        /// <param name="styles">List of styles</param>
        public CoverageLayer (  bool                    isVisible, 
                                int                     opacity,
                                string                  shapefilePath, 
                                string                  name,
                                ShapefileRenderModeType shapefileRenderMode,
                                bool                    useMouseTips,
                                string                  mouseTipField,
                                IStudyInfo              studyInformation,
                                ILayerStyle             activeStyle,
                                IList<ILayerStyle>      styles                      )
        {
            // Every argument is stored as given, including nulls and an opacity outside 0 to 255.
            // Nothing requires ActiveStyle to be one of the entries in Styles, so code that
            // expects that must keep the two in step itself.
            this.IsVisible                              = isVisible;
            this.Opacity                                = opacity;
            this.ShapefilePath                          = shapefilePath;
            this.Name                                   = name;
            this.ShapefileRenderMode                    = shapefileRenderMode;
            this.UseMouseTips                           = useMouseTips;
            this.MouseTipField                          = mouseTipField;
            this.StudyInformation                       = studyInformation;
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

        public IStudyInfo           StudyInformation    { get; set; }
        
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
